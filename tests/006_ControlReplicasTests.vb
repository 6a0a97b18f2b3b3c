Imports System.Reflection
Imports System.ServiceProcess

Public Class ControlReplicasTests
    ' The job: replicador.reinicia = 'True' (estado '0') makes the running service stop the Tellatra services and MySQL,
    ' start them again and reset the row; stopping the service ends its process.
    <Fact>
    Public Sub RestartRequestRestartsMysqlAndResetsTheRow()
        Db.Exec("delete from replicador")
        Db.Exec("insert into replicador (inicia, reinicia, estado) values ('False', 'False', '1')")
        Dim mail As New ServiceController("Tellatra Mail")
        mail.Start()
        Db.WaitFor(Function() IO.File.Exists("/tmp/PrinoRel.lock"), 30)
        Dim mailPid As String = IO.File.ReadAllText("/tmp/PrinoRel.lock")
        Dim service As New ServiceController("TellatraCtrRep")
        service.Start()
        Try
            Dim uptime As Long = CLng(Db.Scalar("select variable_value from information_schema.global_status where variable_name = 'Uptime'"))
            Dim asked As Date = Now
            Db.Exec("update replicador set reinicia = 'True', estado = '0'")
            Assert.True(Db.WaitFor(Function() Db.Scalar("select concat(reinicia, estado, reinicia1, estado1) from replicador") = "False1True0", 120))
            Dim after As Long = CLng(Db.Scalar("select variable_value from information_schema.global_status where variable_name = 'Uptime'"))
            Assert.True(after < uptime + (Now - asked).TotalSeconds - 1, "MySQL was not restarted")
            mail.Refresh()
            Assert.Equal(ServiceControllerStatus.Running, mail.Status)
            Assert.NotEqual(mailPid, IO.File.ReadAllText("/tmp/PrinoRel.lock"))
            ' Its polling thread ends with it: the process is gone before the service manager would end it (10 s).
            Dim asked_stop As Date = Now
            service.Stop()
            Assert.True((Now - asked_stop).TotalSeconds < 9, "the process outlived OnStop")
        Finally
            service.Stop()
            ' The job starts every Tellatra service again: stop them, so that the other tests find them stopped.
            For Each name As String In {"Tellatra Control", "Tellatra Mail", "Tellatra Receiber", "Tellatra Receiber IP GPS", "Tellatra SMS", "Tellatra Telegram"}
                Dim started As New ServiceController(name)
                started.Stop()
            Next
        End Try
    End Sub

    ' errors_log writes through a parameterised Command, after valida_textbox has removed the characters it strips.
    <Fact>
    Public Sub ErrorsAreLoggedWithoutStrippedCharacters()
        Dim svc As New Control_Replica_s.Service1
        Control_Replica_s.Module1.server_rst = New ADODB.Recordset
        GetType(Control_Replica_s.Service1).GetMethod("base_dat", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, Nothing)
        Control_Replica_s.Module1.base_datver()
        Dim tag As String = "t006-" & Guid.NewGuid.ToString("N")
        Control_Replica_s.Module1.errors_log("a\b[c]{d}|e ""f"" & 'g'", tag)
        Assert.Equal("abcde f  'g'", Db.Scalar("select mensaje from errors_hst where evento = '" & tag & "'", "errors_log"))
    End Sub
End Class
