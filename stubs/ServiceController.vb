' Stand-in for the Windows service control manager's ServiceController, which Mono does not
' implement. Only what SettingsManager calls: New(name), Status, Start and Stop. A service runs
' under mono-service (Mono's service host) from the application folder, with the lock file
' /tmp/<service name>.lock, which holds the host's process id while it runs.
Imports System.IO

Namespace Global.System.ServiceProcess

    Public Class ServiceController
        ''' <summary>The installed services: service name and the exe that holds it.</summary>
        Private Shared ReadOnly Installed As New Dictionary(Of String, String) From {{"CAREWare_DTMService", "CAREWareDTM.exe"}}
        Private ReadOnly mServiceName As String

        Public Sub New(ByVal name As String)
            If Not Installed.ContainsKey(name) Then Throw New InvalidOperationException("Service " & name & " was not found on computer '.'.")
            mServiceName = name
        End Sub

        Public ReadOnly Property LockFile As String
            Get
                Return Path.Combine(Path.GetTempPath(), mServiceName & ".lock")
            End Get
        End Property

        ''' <summary>Running while the lock file names a live process, else Stopped.</summary>
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Return If(ProcessId() > 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
            End Get
        End Property

        ''' <summary>Starts the host and waits, up to 10 s, until it has written its lock file.</summary>
        Public Sub Start()
            If ProcessId() > 0 Then Throw New InvalidOperationException("An instance of the service is already running.")
            Dim appFolder As String = AppDomain.CurrentDomain.BaseDirectory
            Dim exe As String = Path.Combine(appFolder, Installed(mServiceName))
            Process.Start("mono-service", String.Format("-l:""{0}"" -d:""{1}"" -n:{2} ""{3}""", LockFile, appFolder, mServiceName, exe)).WaitForExit()
            WaitFor(ServiceControllerStatus.Running)
        End Sub

        ''' <summary>
        ''' Sends the host SIGTERM (it calls OnStop) and waits, up to 10 s, until the service has
        ''' stopped; then ends the host process if a foreground thread still keeps it alive, so a
        ''' stopped service leaves no process behind.
        ''' </summary>
        Public Sub [Stop]()
            Dim pid As Integer = ProcessId()
            If pid <= 0 Then Throw New InvalidOperationException("The service has not been started.")
            Process.Start("kill", pid.ToString).WaitForExit()
            WaitFor(ServiceControllerStatus.Stopped)
            If Directory.Exists("/proc/" & pid) Then Process.GetProcessById(pid).Kill()
        End Sub

        Private Sub WaitFor(ByVal wanted As ServiceControllerStatus)
            Dim until As Date = Date.Now.AddSeconds(10)
            While Status <> wanted AndAlso Date.Now < until
                Threading.Thread.Sleep(100)
            End While
        End Sub

        ''' <summary>The id of the live host process named by the lock file, or 0.</summary>
        Private Function ProcessId() As Integer
            Dim pid As Integer
            If Not File.Exists(LockFile) OrElse Not Integer.TryParse(File.ReadAllText(LockFile).Trim, pid) Then Return 0
            Return If(Directory.Exists("/proc/" & pid), pid, 0)
        End Function
    End Class

End Namespace
