Imports System.IO
Imports System.ServiceProcess
Imports System.Text

' 008 PrinoRel, the mail service, started as "Tellatra Mail" through the service-manager stand-in. It sends the mails
' queued in tellatra.correos to the SMTP stand-in (aiosmtpd on 127.0.0.1:2525 with STARTTLS, mail kept in the Maildir
' /tmp/tellatra_smtp) and writes its history into sms_msj_hst.correos_hst.
Public Class PrinoRelTests
    Private Const Maildir As String = "/tmp/tellatra_smtp/new"
    Private ReadOnly tag As String = Guid.NewGuid.ToString("N").Substring(0, 10)

    ' Global smtp row with ssl_1 'False': System.Net.Mail, HTML body with the text and both links; history row.
    <Fact>
    Public Sub QueuedMailGoesOutThroughSmtpClient()
        Dim address As String = "smtp" & tag & "@dest.test"
        WithService("False", Sub()
                                 Queue("G" & tag, address)
                                 Dim mail As String = Received(address)
                                 Assert.Contains("From: ""Central Pruebas"" <central@tellatra.test>", mail)
                                 Assert.Contains("Subject: ALARMA " & tag, mail)
                                 Assert.Contains("text/html", mail)
                                 Assert.Contains("Aviso de la central", mail)
                                 Assert.Contains("Cuenta: G" & tag, mail)
                                 Assert.Contains("http://mapa/" & tag, mail)
                                 Assert.Contains("http://cam/" & tag, mail)
                                 Assert.True(Db.WaitFor(Function() History("%(s): " & address) > 0, 10))
                                 Assert.Equal("0", Db.Scalar("select count(*) from correos where cuenta = 'G" & tag & "'"))
                             End Sub)
    End Sub

    ' Global smtp row with ssl_1 'True': the CDO.Message path, plain-text body.
    <Fact>
    Public Sub QueuedMailGoesOutThroughCdo()
        Dim address As String = "cdo" & tag & "@dest.test"
        WithService("True", Sub()
                                Queue("G" & tag, address)
                                Dim mail As String = Received(address)
                                Assert.Contains("From: ""Central Pruebas"" <central@tellatra.test>", mail)
                                Assert.Contains("text/plain", mail)
                                Assert.Contains("Aviso de la central", mail)
                                Assert.Contains("http://cam/" & tag, mail)
                                Assert.True(Db.WaitFor(Function() History("%(s): " & address) > 0, 10))
                            End Sub)
    End Sub

    ' An account whose company has its own mail server is sent with the company's sender, text and TLS flag.
    <Fact>
    Public Sub CompanySettingsWinOverTheGlobalOnes()
        Dim address As String = "emp" & tag & "@dest.test"
        Dim station As String = CStr(900000 + New Random().Next(99999))
        Db.Exec("insert into empresas (nombre, mail_add_emp, mail_port_emp, tls_mail_emp, user_mail_emp, pass_mail_emp, account_mail_emp, msj_txt_mail_emp, nm_emp_mail_emp) values ('" & tag & "', '127.0.0.1', '2525', 'False', 'emp', 'clave', 'avisos@empresa.test', 'Mensaje de la empresa', 'Empresa " & tag & "')")
        Dim company As String = Db.Scalar("select id from empresas where nombre = '" & tag & "'")
        Db.Exec("insert into est_empresas (id_empresa, num_est, nom_empresa) values ('" & company & "', '" & station & "', '" & tag & "')")
        Db.Exec("insert into cliente (nombre, cuenta, estacion) values ('" & tag & "', 'E" & tag & "', '" & station & "')")
        Try
            WithService("True", Sub()
                                    Queue("E" & tag, address)
                                    Dim mail As String = Received(address)
                                    Assert.Contains("From: ""Empresa " & tag & """ <avisos@empresa.test>", mail)
                                    Assert.Contains("text/html", mail)
                                    Assert.Contains("Mensaje de la empresa", mail)
                                    Assert.DoesNotContain("Aviso de la central", mail)
                                End Sub)
        Finally
            Db.Exec("delete from cliente where nombre = '" & tag & "'")
            Db.Exec("delete from est_empresas where nom_empresa = '" & tag & "'")
            Db.Exec("delete from empresas where nombre = '" & tag & "'")
        End Try
    End Sub

    ' The ';' list is split into its addresses, and each one, the last too, gets the text with the URL and camera links.
    <Fact>
    Public Sub EveryAddressOfTheListGetsTheLinks()
        Dim addresses As String() = {"a" & tag & "@dest.test", "b" & tag & "@dest.test", "c" & tag & "@dest.test"}
        WithService("False", Sub()
                                 Queue("L" & tag, String.Join(";", addresses))
                                 For Each address As String In addresses
                                     Dim mail As String = Received(address)
                                     Assert.Contains("Cuenta: L" & tag, mail)
                                     Assert.Contains("http://mapa/" & tag, mail)
                                     Assert.Contains("URL CAM: " & vbLf & "http://cam/" & tag, mail)
                                 Next
                             End Sub)
    End Sub

    ' A mail without an address fails in CDO.Message and leaves its error line in the history.
    <Fact>
    Public Sub MailWithoutAddressLeavesAnErrorRow()
        WithService("True", Sub()
                                Dim before As Integer = CInt(Db.Scalar("select ifnull(max(id), 0) from correos_hst", "sms_msj_hst"))
                                Queue("V" & tag, "")
                                Assert.True(Db.WaitFor(Function() CInt(Db.Scalar("select count(*) from correos_hst where id > " & before & " and mensaje like 'An internal error has occured. Code:4003-" & &H8004020C & " At least one recipient%'", "sms_msj_hst")) > 0, 30))
                            End Sub)
    End Sub

    ' registro refusing (estado 'False' for a serial): the service says so in smtp and leaves the queue alone.
    <Fact>
    Public Sub RefusedLicenceHoldsTheQueue()
        Dim address As String = "lic" & tag & "@dest.test"
        Db.WithTableSaved("registro", Sub()
                                       Db.Exec("insert into registro (serie, estado) values ('S" & tag & "', 'False')")
                                       WithService("False", Sub()
                                                                Assert.True(Db.WaitFor(Function() Db.Scalar("select mensaje1 from smtp order by id limit 1") = "Registro Tellatra Bloqueado", 30))
                                                                Queue("R" & tag, address)
                                                                Threading.Thread.Sleep(5000)
                                                                Assert.Equal("1", Db.Scalar("select count(*) from correos where cuenta = 'R" & tag & "'"))
                                                                Assert.Empty(Directory.GetFiles(Maildir).Where(Function(f) File.ReadAllText(f).Contains("X-RcptTo: " & address)))
                                                            End Sub)
                                       Db.Exec("delete from correos where cuenta = 'R" & tag & "'")
                                   End Sub)
    End Sub

    ' Runs the test with the global smtp row pointing at the SMTP stand-in and the service running; restores the row.
    Private Sub WithService(ssl As String, test As Action)
        Db.WithTableSaved("smtp", Sub()
                                   Db.Exec("insert into smtp (server) values (null)")
                                   Db.Exec("update smtp set server = '127.0.0.1', puerto = '2525', usuario = 'central', clave = 'clave', correo = 'central@tellatra.test', empresa = 'Central Pruebas', mensaje = 'Aviso de la central', ssl_1 = '" & ssl & "', mensaje1 = '' order by id limit 1")
                                   Dim service As New ServiceController("Tellatra Mail")
                                   service.Start()
                                   Assert.True(Db.WaitFor(Function() File.Exists("/tmp/PrinoRel.lock"), 10), "the service did not start")
                                   Dim pid As Integer = CInt(File.ReadAllText("/tmp/PrinoRel.lock").Trim)
                                   Try
                                       Assert.True(Db.WaitFor(Function() Db.Scalar("select mensaje1 from smtp order by id limit 1") <> "", 30), "the service did not start")
                                       test()
                                   Finally
                                       service.Stop()
                                       ' After OnStop the worker threads go on (carga_db shows its MsgBox once the connections
                                       ' are closed), so the process is ended here rather than by the stand-in 20 s later.
                                       If Not Db.WaitFor(Function() Not Directory.Exists("/proc/" & pid), 3) Then Process.GetProcessById(pid).Kill()
                                   End Try
                               End Sub)
    End Sub

    Private Sub Queue(account As String, mail As String)
        Db.Exec("insert into correos (cuenta, nom_cuenta, particion, tipo, fecha, hora, url, descripcion, num_part, url_cam, mail) values ('" & account & "', 'Casa " & tag & "', 'Principal', 'ALARMA " & tag & "', '2025-01-02', '10:11', 'http://mapa/" & tag & "', 'Zona 3 Puerta', '1', 'http://cam/" & tag & "', '" & mail & "')")
    End Sub

    Private Function History(pattern As String) As Integer
        Return CInt(Db.Scalar("select count(*) from correos_hst where mensaje like '" & pattern & "'", "sms_msj_hst"))
    End Function

    ' The mail the SMTP stand-in received for the address: its headers and its decoded body.
    Private Function Received(address As String) As String
        Dim mail As String = Nothing
        Db.WaitFor(Function()
                       For Each file As String In Directory.GetFiles(Maildir)
                           Dim raw As String = IO.File.ReadAllText(file).Replace(vbCrLf, vbLf)
                           If raw.Contains("X-RcptTo: " & address & vbLf) Then
                               Dim split As Integer = raw.IndexOf(vbLf & vbLf)
                               Dim body As String = raw.Substring(split + 2)
                               If raw.Substring(0, split).Contains("Content-Transfer-Encoding: base64") Then body = Encoding.UTF8.GetString(Convert.FromBase64String(body))
                               mail = raw.Substring(0, split + 2) & body.Replace(vbCrLf, vbLf)
                               Return True
                           End If
                       Next
                       Return False
                   End Function, 30)
        Assert.True(mail IsNot Nothing, "no mail for " & address)
        Return mail
    End Function
End Class
