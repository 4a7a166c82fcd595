' Stand-in for the Windows service manager, for this project's runs under Mono: the members of
' System.ServiceProcess.ServiceController that the config program calls. It controls a service
' that Mono's service host runs from the program's own folder, as the README starts it:
' mono-service -l:FOLDER/NAME.lock FOLDER/NAME.exe. The lock file holds the host's process id.

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    Running = 4
End Enum

Public Class ServiceController

    Public Property ServiceName As String

    Private ReadOnly Property Folder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Private ReadOnly Property LockFile As String
        Get
            Return Path.Combine(Folder, ServiceName & ".lock")
        End Get
    End Property

    ' The host's process id, or 0 when it does not run.
    Private Function HostId() As Integer
        Dim id As Integer
        If File.Exists(LockFile) AndAlso Integer.TryParse(File.ReadAllText(LockFile).Trim, id) AndAlso Directory.Exists("/proc/" & id) Then Return id
        Return 0
    End Function

    ' The host runs the service once it catches SIGTERM (bit 15 of SigCgt), so that a stop runs the
    ' service's stop; before that it is still starting.
    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Dim id As Integer = HostId()
            If id = 0 Then Return ServiceControllerStatus.Stopped
            For Each line As String In File.ReadAllLines("/proc/" & id & "/status")
                If line.StartsWith("SigCgt:") AndAlso (Convert.ToUInt64(line.Substring(7).Trim, 16) And &H4000UL) <> 0 Then Return ServiceControllerStatus.Running
            Next
            Return ServiceControllerStatus.StartPending
        End Get
    End Property

    ' A lock file left by a host that no longer runs would stop mono-service from starting.
    Public Sub Start()
        If HostId() = 0 Then File.Delete(LockFile)
        Run("mono-service", "-l:""" & LockFile & """ """ & Path.Combine(Folder, ServiceName & ".exe") & """")
    End Sub

    ' SIGTERM lets the host run the service's stop before it ends.
    Public Sub [Stop]()
        Run("kill", "-TERM " & HostId())
    End Sub

    Public Sub WaitForStatus(ByVal desired As ServiceControllerStatus)
        Do Until Status = desired
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Shared Sub Run(ByVal command As String, ByVal arguments As String)
        Using p As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False})
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(command & " " & arguments & " failed")
        End Using
    End Sub

End Class
