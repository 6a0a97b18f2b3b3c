' Stand-in for the Windows service manager (System.ServiceProcess.ServiceController), which Mono does not
' implement. It sits in the global namespace, so the programs' unqualified "ServiceController" finds it
' before System.ServiceProcess. MySQL (MYSQL, mysql, mysql8) is reported Running while MariaDB answers on
' 127.0.0.1:3306 and is stopped/started with "service mariadb"; the project's own services are run with
' mono-service from the folder of this assembly, their pid kept in /tmp/<program>.lock.
Imports System.ServiceProcess

Public Class ServiceController
    Implements IDisposable
    Private Shared ReadOnly programs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Tellatra Eventos", "EventosTellatra"}, {"Tellatra Telegram", "CyveTor"}, {"CyveTor", "CyveTor"},
        {"Tellatra SMS", "MensajesSMS"}, {"Tellatra Mail", "PrinoRel"}, {"PrinoRel", "PrinoRel"},
        {"Tellatra Receiber", "TalsaRio"}, {"TalsaRio", "TalsaRio"}, {"Tellatra Receiber IP GPS", "ReceiberIpGps"},
        {"Tellatra Control", "MelteRex"}, {"MelteRex", "MelteRex"}, {"TellatraCtrRep", "ControlReplicas"},
        {"TellatraCtrReplicTellatra", "ControlReplicas"}, {"TellatraCtrServices", "TellatraCrtlService"}}
    Private Shared ReadOnly mysqlNames As String() = {"mysql", "mysql8"}

    Public Property ServiceName As String
    Public Property DisplayName As String
    Private _status As ServiceControllerStatus

    Public Sub New()
    End Sub

    Public Sub New(name As String)
        ServiceName = name
        DisplayName = name
        Refresh()
    End Sub

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Return _status
        End Get
    End Property

    Public Shared Function GetServices() As ServiceController()
        Dim list As New List(Of ServiceController)
        For Each name As String In mysqlNames.Take(1).Concat(programs.Keys)
            If IsMysql(name) OrElse IO.File.Exists(ProgramPath(name)) Then list.Add(New ServiceController(name))
        Next
        Return list.ToArray()
    End Function

    Public Sub Refresh()
        If IsMysql(ServiceName) Then
            _status = If(MysqlAnswers(), ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
        ElseIf programs.ContainsKey(If(ServiceName, "")) Then
            _status = If(RunningPid() > 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
        Else
            Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
        End If
    End Sub

    Public Sub Start()
        If IsMysql(ServiceName) Then
            Run("service", "mariadb start")
        ElseIf RunningPid() = 0 Then
            If Not IO.File.Exists(ProgramPath(ServiceName)) Then Throw New InvalidOperationException("Cannot start service " & ServiceName)
            ' mono-service does not start while its lock file exists; a service that ended by Kill leaves it behind.
            IO.File.Delete(LockPath())
            Run("mono-service", "-l:" & LockPath() & " -d:" & IO.Path.GetDirectoryName(ProgramPath(ServiceName)) & " " & ProgramPath(ServiceName))
        End If
    End Sub

    Public Sub [Stop]()
        If IsMysql(ServiceName) Then
            Run("service", "mariadb stop")
            Return
        End If
        Dim pid As Integer = RunningPid()
        If pid = 0 Then Return
        ' mono-service runs OnStop on TERM; a service whose threads outlive it for 10 s is ended as the service manager would.
        Run("kill", "-TERM " & pid)
        For i As Integer = 1 To 100
            If Not Alive(pid) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        If Alive(pid) Then Run("kill", "-KILL " & pid)
        While Alive(pid)
            Threading.Thread.Sleep(100)
        End While
    End Sub

    ' Nothing is held open here; Dispose exists so the programs can release it with Using, as the real one.
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Private Shared Function IsMysql(name As String) As Boolean
        Return mysqlNames.Contains(If(name, "").ToLowerInvariant())
    End Function

    Private Shared Function ProgramPath(name As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), programs(name) & ".exe")
    End Function

    Private Function LockPath() As String
        Return "/tmp/" & programs(ServiceName) & ".lock"
    End Function

    Private Function RunningPid() As Integer
        Dim pid As Integer
        Try
            If Integer.TryParse(IO.File.ReadAllText(LockPath()).Trim(), pid) AndAlso Alive(pid) Then Return pid
        Catch ex As IO.IOException
        End Try
        Return 0
    End Function

    ' A process that has ended but is not yet reaped (state Z) counts as ended.
    Private Shared Function Alive(pid As Integer) As Boolean
        Try
            Dim stat As String = IO.File.ReadAllText("/proc/" & pid & "/stat")
            Return stat.Substring(stat.LastIndexOf(")"c) + 2, 1) <> "Z"
        Catch ex As IO.IOException
            Return False
        End Try
    End Function

    Private Shared Function MysqlAnswers() As Boolean
        Try
            Using client As New Net.Sockets.TcpClient()
                client.Connect("127.0.0.1", 3306)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    Private Shared Sub Run(file As String, args As String)
        Using p As Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub
End Class
