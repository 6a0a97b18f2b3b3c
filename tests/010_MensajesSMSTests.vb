Imports System.IO
Imports System.ServiceProcess

' 010 MensajesSMS: the service ("Tellatra SMS", started with mono-service through the ServiceController stand-in)
' sends the SMS queued in sms_msj_N through a GSM modem (GsmModem stand-in behind the SerialPort stand-in), a web
' gateway (HttpGateway stand-in) or the phone (JustRemotePhone stand-in), and writes sms_msj_hst.
Public Class MensajesSMSTests
    Private Shared ReadOnly bin As String = Path.GetDirectoryName(GetType(MensajesSMSTests).Assembly.Location)
    Private Const Ports As String = "puerto1 = null, puerto2 = null, puerto3 = null, puerto4 = null, script1 = null, script1_1 = null"
    Private ReadOnly since As String = Db.Scalar("select coalesce(max(id), 0) from sms_msj_hst", "sms_msj_hst")

    ' A modem sends the first row of its queue with AT+CMGS after the set-up and check commands; the text keeps the
    ' map link whole and the history row (date and time) is written.
    <Fact>
    Public Sub ModemSendsTheQueuedSms()
        Dim log As String = Path.GetTempFileName()
        Queue(1, "600111021", "https://www.google.com/maps?q=-12.3%2B45.6")
        RunService("puerto1 = 'COM21', velocidad1 = '9600', pariedad1 = 'Ninguno', num_bits1 = '8', bits1 = '1'",
                   Function() History("Modem 1", "600111021") IsNot Nothing, "GsmModem.exe COM21 --log " & log)
        Dim lines As String() = File.ReadAllLines(log)
        Assert.Equal({"AT+CMGF=1", "AT+CSMP = 17,167,0,0", "AT", "AT+CREG?", "AT+CSQ", "AT+CMGS=""600111021"""}, lines.Take(6).ToArray())
        Assert.Equal("SMS" & vbTab & "600111021" & vbTab & "ALERTA DE - T010\n2026-12-18 - 10:30:00\n1001 - Banco Sur\n1 - Oficina\nALARMA\nIntrusion zona 3\nhttps://www.google.com/maps?q=-12.3%2B45.6", lines(6))
    End Sub

    ' A modem that answers AT+CMGS with +CMS ERROR: 500 leaves that error in the history (modem 2's error watch).
    <Fact>
    Public Sub ModemErrorReplyIsRecorded()
        Queue(2, "600111022", "")
        RunService("puerto2 = 'COM22', velocidad2 = '9600', pariedad2 = 'Par', num_bits2 = '8', bits2 = '1'",
                   Function() Db.Scalar("select modem from sms_msj_hst where mensaje = 'Error - Red Celular - Unknown error' and id > " & since, "sms_msj_hst") = "Módem 2",
                   "GsmModem.exe COM22 --log " & Path.GetTempFileName() & " --cmgs-reply ""+CMS ERROR: 500""")
    End Sub

    ' The web gateway gets GET script1 & number & script2 & script3 & text (spaces as '+').
    <Fact>
    Public Sub GatewaySendsTheQueuedSms()
        Dim record As String = Path.GetTempFileName()
        Queue(5, "600111025", "")
        RunService("script1 = 'http://127.0.0.1:18010/sms?to=', script2 = '&text=', script3 = ''",
                   Function() History("Web Service 1", "600111025") IsNot Nothing, "HttpGateway.exe 18010 " & record)
        Assert.Contains("""path"":""/sms"",""query"":""to=600111025&text=ALERTA+DE+-+T010%0A2026-12-18+-+10:30:00%0A1001+-+Banco+Sur", File.ReadAllText(record))
    End Sub

    ' With justphone set in the settings file, the phone gets the text through Phone.SendSMS.
    <Fact>
    Public Sub PhoneSendsTheQueuedSms()
        Dim phoneLog As String = Path.Combine(Path.GetTempPath(), "JustRemotePhone.log")
        Dim before As Long = If(File.Exists(phoneLog), New FileInfo(phoneLog).Length, 0)
        Dim settings As New ADODB.Connection
        settings.Open("Provider=Microsoft.Jet.OLEDB.4.0; data source=/usr/share/tellatra/server.dll")
        Dim justphone As String = settings.Execute("select justphone from serv_com").Fields(0).Value.ToString
        settings.Execute("update serv_com set justphone = 'True'")
        Try
            Queue(7, "600111027", "")
            RunService("empresa = 'T010'", Function() History("Just Remote Phone", "600111027") IsNot Nothing)
            Assert.StartsWith("SMS 600111027 ALERTA DE TELLATRA  \n2026-12-18 - 10:30:00 \n1001 - Banco Sur ", File.ReadAllText(phoneLog).Substring(CInt(before)))
        Finally
            settings.Execute("update serv_com set justphone = '" & justphone & "'")
            settings.Close()
        End Try
    End Sub

    Private Sub Queue(port As Integer, number As String, url As String)
        Db.Exec("delete from sms_msj_" & port)
        Db.Exec("insert into sms_msj_" & port & " (cuenta, nom_cuenta, particion, tipo, fecha, hora, descripcion, num_part, url, num_sms1) values ('1001', 'Banco Sur', 'Oficina', 'ALARMA', '2026-12-18', '10:30:00', 'Intrusion zona 3', '1', '" & url & "', '" & number & "')")
    End Sub

    Private Function History(modem As String, number As String) As String
        Return Db.Scalar("select hora from sms_msj_hst where id > " & since & " and modem = '" & modem & "' and mensaje like '" & number & " - ALERTA DE%'", "sms_msj_hst")
    End Function

    ' Starts the device stand-in, sets the single sms_conf row (only the given port), runs the service until sent()
    ' holds, stops it all and removes the rows made.
    Private Sub RunService(conf As String, sent As Func(Of Boolean), Optional device As String = Nothing)
        Dim stand_in As Process = Nothing
        If device IsNot Nothing Then
            stand_in = Process.Start(New ProcessStartInfo("mono", Path.Combine(bin, device)) With {.UseShellExecute = False})
            Dim port As Integer = If(device.StartsWith("GsmModem"), 61000 + CInt(device.Split(" "c)(1).Substring(3)), CInt(device.Split(" "c)(1)))
            Db.WaitFor(Function()
                           Using probe As New Net.Sockets.TcpClient()
                               probe.Connect("127.0.0.1", port)
                               Return True
                           End Using
                       End Function, 20)
        End If
        If Db.Scalar("select count(*) from sms_conf") = "0" Then Db.Exec("insert into sms_conf (empresa) values ('T010')")
        Db.Exec("update sms_conf set empresa = 'T010', " & Ports & ", " & conf)
        Dim service As New ServiceController("Tellatra SMS")
        service.Start()
        Try
            Assert.True(Db.WaitFor(sent, 90), "nothing sent")
        Finally
            Db.StopAndWait(service)
            If stand_in IsNot Nothing AndAlso Not stand_in.HasExited Then stand_in.Kill()
            Db.Exec("update sms_conf set " & Ports)
            For n As Integer = 1 To 7
                Db.Exec("delete from sms_msj_" & n & " where cuenta in ('@', '1001')")
            Next
            Db.Exec("delete from sms_msj_hst where id > " & since, "sms_msj_hst")
        End Try
    End Sub
End Class
