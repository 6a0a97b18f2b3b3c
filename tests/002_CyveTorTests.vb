Imports System.Reflection
Imports System.ServiceProcess
Imports Newtonsoft.Json.Linq

' 002 CyveTor: the Telegram/WhatsApp service, against the HTTP stand-in stubs/HttpGateway (started here on a
' port of its own; the service's Telegram address comes from CyveTor.local.config beside the program).
Public Class CyveTorTests
    Private Shared ReadOnly bin As String = IO.Path.GetDirectoryName(GetType(CyveTor.Telegram).Assembly.Location)
    Private Const Down As String = "http://127.0.0.1:1/"

    ' The getMe call sets the status (a bot id above 2^31), each queued Telegram row is sent with its whole text,
    ' with the company's bot where the account's company has one, and the history and heartbeat rows are written.
    <Fact>
    Public Sub TelegramRowsAreSentWithTheirBotAndWholeText()
        Using gw As New Gateway(18091)
            Db.Exec("insert into empresas (nombre, tk_telegram_emp, nm_emp_mail_emp) values ('t002', '555000111:AAcompany', 'Empresa T002')")
            Dim company As String = Db.Scalar("select id from empresas where nombre = 't002'")
            Db.Exec("insert into est_empresas (id_empresa, num_est) values ('" & company & "', '902')")
            Db.Exec("insert into cliente (cuenta, estacion) values ('t002b', '902')")
            Try
                WithService(gw, "insert into whats_cfg (empresa, password) values ('t002', '7012345678:AAglobal')",
                    Sub()
                        Queue("t002a", "Zona 3 & puerta #2 +1", "+593 99 100-0001", "Telegram")
                        Queue("t002b", "Zona 4", "593991000002", "Telegram")
                        Assert.True(Db.WaitFor(Function() gw.Records("/sendMessage").Count = 2, 20))
                        Dim first As JObject = gw.Records("/sendMessage").Single(Function(r) Field(r, "chat_id") = "593991000001")
                        Assert.Equal("/bot7012345678:AAglobal/sendMessage", first("path").ToString)
                        Assert.Contains("Zona 3 & puerta #2 +1", Field(first, "text"))
                        Assert.StartsWith("/bot555000111:AAcompany/", gw.Records("/sendMessage").Single(Function(r) Field(r, "chat_id") = "593991000002")("path").ToString)
                        Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from whats_msj_hst where mensaje like 'Send Telegram Message - 59399100000%'", "sms_msj_hst") = "2", 10))
                        Assert.Equal("Telegram en línea", Db.Scalar("select mensaje from whats_cfg"))
                        Assert.True(Db.WaitFor(Function() Db.Scalar("select whats_init from control_servicios") = "True", 10))
                        Assert.Equal("0", Db.Scalar("select count(*) from whats_msj where cuenta like 't002%'"))
                    End Sub)
            Finally
                Db.Exec("delete from cliente where cuenta = 't002b'")
                Db.Exec("delete from est_empresas where num_est = '902'")
                Db.Exec("delete from empresas where nombre = 't002'")
            End Try
        End Using
    End Sub

    ' The relay is tested first (test-telegram), then the queued row is posted to it and logged as sent.
    <Fact>
    Public Sub WhatsappRowGoesToTheVerifiedRelay()
        Using gw As New Gateway(18091)
            WithService(gw, "insert into whats_cfg (empresa, url_svr) values ('t002', '" & gw.Url & "/wa1')",
                Sub()
                    Assert.True(Db.WaitFor(Function() gw.Records("/wa1").Any(Function(r) Field(r, "tipo") = "test-telegram"), 15))
                    Queue("t002c", "Zona 5", "593991000003", "Whatsapp")
                    Assert.True(Db.WaitFor(Function() gw.Records("/wa1").Any(Function(r) Field(r, "numero") = "593991000003"), 20))
                    Dim sent As JObject = gw.Records("/wa1").Single(Function(r) Field(r, "numero") = "593991000003")
                    Assert.Equal("msg-text", Field(sent, "tipo"))
                    Assert.Contains("t002c", Field(sent, "mensaje"))
                    Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from whats_msj_hst where mensaje like 'Send Whatsapp Server Message - 593991000003 - %Mensaje Enviado'", "sms_msj_hst") = "1", 10))
                    Assert.Equal("0", Db.Scalar("select count(*) from whats_msj_hst where mensaje like 'Error Send Whatsapp Server Message - 593991000003%'", "sms_msj_hst"))
                End Sub)
        End Using
    End Sub

    ' With the Cloud API set, the row is posted as a template message with the Bearer token and logged.
    <Fact>
    Public Sub WhatsappRowGoesToTheCloudApi()
        Using gw As New Gateway(18091)
            WithService(gw, "insert into whats_cfg (empresa, url_svr_api, token_whats, nm_template_api) values ('t002', '" & gw.Url & "/v17.0/100/messages', 'tok002', 'alarma_t002')",
                Sub()
                    Queue("t002d", "Zona 6", "593991000004", "Whatsapp")
                    Assert.True(Db.WaitFor(Function() gw.Records("/v17.0/100/messages").Count = 1, 20))
                    Dim body As JObject = JObject.Parse(gw.Records("/v17.0/100/messages").Single()("body").ToString)
                    Assert.Equal("593991000004", body("to").ToString)
                    Assert.Equal("alarma_t002", body("template")("name").ToString)
                    Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from whats_msj_hst where mensaje like 'Send WhatsApp_api Message - 593991000004 - t002d%'", "sms_msj_hst") = "1", 10))
                    Assert.True(Db.WaitFor(Function() Db.Scalar("select mensaje_whats_api from control_servicios") = "True", 10))
                End Sub)
        End Using
    End Sub

    ' A company's own relay is tested, then sent the message.
    <Fact>
    Public Sub CompanyRelayIsTestedThenSent()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            Dim row As Object() = {"ALARMA ROBO", "t002e", "Casa", "001", "Principal", "Zona 1", "01/01/2025", "10:00:00", "593991000005", "", "Whatsapp", "", gw.Url & "/emp", "Empresa T002"}
            Run(telegram, "whats_send_emp", New Object() {row})
            Dim records As List(Of JObject) = gw.Records("/emp")
            Assert.Equal({"test-telegram", "msg-text"}, records.Select(Function(r) Field(r, "tipo")).ToArray())
            Assert.StartsWith("Empresa T002 Reporte", Field(records(1), "mensaje"))
        End Using
    End Sub

    ' Rotation: successive messages go to the verified relays in turn.
    <Fact>
    Public Sub MessagesRotateOverTheRelays()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            For i As Integer = 1 To 3
                Run(telegram, "distribuir_whats", New Object() {New String() {gw.Url & "/a", gw.Url & "/b", "", "", "", "", "", "", "texto " & i, "593991000006", "msg-text", "", Nothing}})
            Next
            Assert.Equal({"/a", "/b", "/a"}, gw.Records("").Select(Function(r) r("path").ToString).ToArray())
        End Using
    End Sub

    ' The rotation follows the relays that are up: a counter past a smaller set starts again at the first relay, and a
    ' relay down between two others is skipped.
    <Fact>
    Public Sub RotationFollowsTheRelaysThatAreUp()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            For Each relays As String() In New String()() {({"/a", "/b", "/c"}), ({"/a", "/b", "/c"}), ({"/a", "/b", ""}), ({"/a", "", "/c"}), ({"/a", "", "/c"})}
                Dim slots As String() = relays.Select(Function(r) If(r = "", "", gw.Url & r)).ToArray()
                Run(telegram, "distribuir_whats", New Object() {New String() {slots(0), slots(1), slots(2), "", "", "", "", "", "texto", "593991000006", "msg-text", "", Nothing}})
            Next
            Assert.Equal({"/a", "/b", "/a", "/c", "/a"}, gw.Records("").Select(Function(r) r("path").ToString).ToArray())
        End Using
    End Sub

    ' Failover: a relay that does not answer is marked down and the message goes to the next relay 30 s later.
    <Fact>
    Public Sub UnansweredMessageFailsOverToTheNextRelay()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            SetField(telegram, "verif_whats2", 1)
            Run(telegram, "send_message1", "texto t002", "593991000007", Down, "msg-text", "", gw.Url & "/a", Down, "", "", "", "", "", "")
            Assert.Equal(0, GetField(telegram, "verif_whats2"))
            Assert.True(Db.WaitFor(Function() gw.Records("/a").Any(Function(r) Field(r, "numero") = "593991000007"), 10))
        End Using
    End Sub

    ' A number the relays refuse ("Falla Envio") is handed on until it has failed eleven times, then dropped.
    <Fact>
    Public Sub RefusedNumberIsDroppedAfterElevenFailures()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            Run(telegram, "send_message", "texto t002", "no-number", gw.Url & "/a", "msg-text", "", gw.Url & "/a", "", "", "", "", "", "", "")
            Assert.True(Db.WaitFor(Function() gw.Records("/a").Count = 11, 10))
            Threading.Thread.Sleep(2000)
            Assert.Equal(11, gw.Records("/a").Count)
        End Using
    End Sub

    ' Server 4 records a server fault (an alarm for account 0000) after more than 30 empty replies, not after each.
    <Fact>
    Public Sub ServerFaultIsRecordedAfterThirtyEmptyReplies()
        Dim telegram As CyveTor.Telegram = Loaded()
        Dim server As String = Down & "t002-" & Guid.NewGuid.ToString("N")
        SetField(telegram, "verifica_whats_chk", True)
        SetField(telegram, "contador_whats4", 29)
        Try
            Dim thirtieth As New Threading.Thread(Sub() Run(telegram, "send_message3", "texto", "593991000008", server, "msg-text", "", "", "", "", "", "", "", "", ""))
            thirtieth.Start()
            Threading.Thread.Sleep(3000)
            Run(telegram, "send_message3", "texto", "593991000008", server, "msg-text", "", "", "", "", "", "", "", "", "")
            thirtieth.Join()
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from temporales where cuenta_mst = '0000' and descripcion = 'FALLA DE SERVIDOR WHATSAPP " & server & "'") = "1", 5))
            Threading.Thread.Sleep(1000)
            Assert.Equal("1", Db.Scalar("select count(*) from temporales where descripcion like '%" & server & "'"))
        Finally
            Db.Exec("delete from temporales where descripcion like '%" & server & "'")
        End Try
    End Sub

    ' An error reply of the Bot API is logged in errors_log with its date and time.
    <Fact>
    Public Sub TelegramErrorIsLoggedWithItsTime()
        Using gw As New Gateway(18091)
            Dim telegram As CyveTor.Telegram = Loaded()
            SetField(telegram, "telegram_api", gw.Url)
            Const evento As String = "Servicio Telegram - Telegram - SimpleExceptionHandling"
            Db.Exec("delete from errors_hst where evento = '" & evento & "'", "errors_log")
            Run(telegram, "envia_msg_telegram", New Object() {New Object() {"ALARMA", "t002f", "Casa", "001", "P", "Z", "01/01/2025", "10:00", "593991000009", "", "Telegram", "", "no-token", "T002"}})
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from errors_hst where evento = '" & evento & "'", "errors_log") = "2", 10))
            Assert.Matches("^\d\d:\d\d:\d\d$", Db.Scalar("select hora from errors_hst where evento = '" & evento & "'", "errors_log"))
            Db.Exec("delete from errors_hst where evento = '" & evento & "'", "errors_log")
        End Using
    End Sub

    ' Runs the service (as the service manager does) on the given whats_cfg row, with the Telegram address at the gateway.
    Private Shared Sub WithService(gw As Gateway, whats_cfg As String, check As Action)
        Db.Exec("delete from whats_cfg")
        Db.Exec(whats_cfg)
        Db.Exec("update control_servicios set whats_init = null, mensaje_whats_api = null")
        Db.Exec("delete from whats_msj_hst where mensaje like '%5939910000%'", "sms_msj_hst")
        IO.File.WriteAllText(IO.Path.Combine(bin, "CyveTor.local.config"), "<appSettings><add key=""telegram_api"" value=""" & gw.Url & """ /></appSettings>")
        Dim service As New ServiceController("CyveTor")
        ' OnStop ends the process itself, which leaves mono-service's lock file behind; mono-service refuses to start over it.
        If service.Status = ServiceControllerStatus.Stopped Then IO.File.Delete("/tmp/CyveTor.lock")
        service.Start()
        Try
            check()
        Finally
            Db.StopAndWait(service)
            IO.File.Delete(IO.Path.Combine(bin, "CyveTor.local.config"))
            Db.Exec("delete from whats_msj where cuenta like 't002%'")
            Db.Exec("delete from whats_cfg where empresa = 't002'")
        End Try
    End Sub

    Private Shared Sub Queue(cuenta As String, descripcion As String, numero As String, service As String)
        Db.Exec("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) values ('" &
                cuenta & "','Casa " & cuenta & "','Principal','ALARMA ROBO','1','BA','" & descripcion & "','001','http://maps.example/?q=1','01/01/2025','10:00:00','" & numero & "','" & service & "','')")
    End Sub

    ' A Telegram instance with the program's connections open, as OnStart opens them.
    Private Shared Function Loaded() As CyveTor.Telegram
        Dim telegram As New CyveTor.Telegram
        If CyveTor.Module1.server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
            Run(telegram, "base_dat")
            CyveTor.Module1.base_datver()
            CyveTor.Module1.carga_db(CyveTor.Module1.dbs, "tellatra")
        End If
        Return telegram
    End Function

    Private Shared Function Run(telegram As CyveTor.Telegram, name As String, ParamArray args As Object()) As Object
        Return GetType(CyveTor.Telegram).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(telegram, args)
    End Function

    Private Shared Sub SetField(telegram As CyveTor.Telegram, name As String, value As Object)
        GetType(CyveTor.Telegram).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(telegram, value)
    End Sub

    Private Shared Function GetField(telegram As CyveTor.Telegram, name As String) As Object
        Return GetType(CyveTor.Telegram).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(telegram)
    End Function

    ' A form or query field of a recorded request, decoded.
    Private Shared Function Field(record As JObject, name As String) As String
        For Each pair As String In (record("query").ToString & "&" & record("body").ToString).Split("&"c)
            If pair.StartsWith(name & "=") Then Return Uri.UnescapeDataString(pair.Substring(name.Length + 1).Replace("+", " "))
        Next
        Return Nothing
    End Function

    ' The HTTP stand-in on a port, recording into a file of its own.
    Private Class Gateway
        Implements IDisposable
        Public ReadOnly Url As String
        Private ReadOnly file As String = IO.Path.GetTempFileName()
        Private ReadOnly server As Process

        Public Sub New(port As Integer)
            Url = "http://127.0.0.1:" & port
            server = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(bin, "HttpGateway.exe") & """ " & port & " " & file) With {.UseShellExecute = False})
            Db.WaitFor(Function()
                           Using client As New Net.Sockets.TcpClient()
                               client.Connect("127.0.0.1", port)
                               Return True
                           End Using
                       End Function, 10)
        End Sub

        ' The recorded requests whose path ends with the given text, in order.
        Public Function Records(path As String) As List(Of JObject)
            Return IO.File.ReadAllLines(file).Select(Function(line) JObject.Parse(line)).Where(Function(r) r("path").ToString.EndsWith(path)).ToList()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            server.Kill()
            server.WaitForExit()
            IO.File.Delete(file)
        End Sub
    End Class
End Class
