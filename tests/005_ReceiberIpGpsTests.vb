Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Text.RegularExpressions

' 005 ReceiberIpGps runs as a service on the ports of a puerto_ip_gps row the tests make; the tests play the trackers.
Public Class ReceiberIpGpsTests
    Private Const PuertoEbs As Integer = 39051, PuertoSky As Integer = 39052
    Private Shared ReadOnly latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ' Starts the service (with the replica setting on when asked), runs the body, stops it and removes the rows the run made.
    Private Shared Sub ConServicio(cuerpo As Action, Optional replica As Boolean = False)
        Dim desde As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        Dim desde_temporal As String = Db.Scalar("select coalesce(max(indice), 0) from temporales")
        Db.Exec("delete from puerto_ip_gps")
        Db.Exec("insert into puerto_ip_gps (puerto_ebs, puerto_sky) values ('" & PuertoEbs & "', '" & PuertoSky & "')")
        Dim settings As New ADODB.Connection
        settings.Open("Provider=Microsoft.Jet.OLEDB.4.0; data source=/usr/share/tellatra/server.dll")
        Dim replica_antes As String = settings.Execute("select replica from serv_com").Fields(0).Value.ToString
        If replica Then settings.Execute("update serv_com set replica = 'True'")
        Dim servicio As New ServiceController("Tellatra Receiber IP GPS")
        servicio.Start()
        Try
            cuerpo()
        Finally
            settings.Execute("update serv_com set replica = '" & replica_antes & "'")
            settings.Close()
            servicio.Stop()
            Db.WaitFor(Function()
                           servicio.Refresh()
                           Return servicio.Status = ServiceControllerStatus.Stopped
                       End Function, 30)
            Db.Exec("delete from puerto_ip_gps")
            Db.Exec("delete from receiber_serial where id > " & desde & " and canal in ('EBS', 'SKY')")
            Db.Exec("delete from temporales where indice > " & desde_temporal & " and codigo = 'FPRI'")
        End Try
    End Sub

    ' Connects as a tracker once the service listens on the port.
    Private Shared Function Conecta(puerto As Integer) As TcpClient
        Dim cliente As TcpClient = Nothing
        Assert.True(Db.WaitFor(Function()
                                   cliente = New TcpClient("127.0.0.1", puerto)
                                   Return True
                               End Function, 30), "nothing listens on " & puerto)
        cliente.ReceiveTimeout = 3000
        Return cliente
    End Function

    ' Sends the bytes and returns what the service answers (nothing within 3 s: empty).
    Private Shared Function Pide(cliente As TcpClient, datos As Byte()) As Byte()
        cliente.GetStream().Write(datos, 0, datos.Length)
        Dim buffer(1023) As Byte
        Try
            Return buffer.Take(cliente.GetStream().Read(buffer, 0, buffer.Length)).ToArray()
        Catch ex As IO.IOException
            Return New Byte() {}
        End Try
    End Function

    Private Shared Function Pide(cliente As TcpClient, texto As String) As String
        Return latin1.GetString(Pide(cliente, latin1.GetBytes(texto)))
    End Function

    ' An EBS tracker: a text frame is stored as it is and acknowledged with ACK (6); an XML packet is turned into an S011
    ' frame and committed by its sq; a packet whose msg can't be read is committed and not stored. A packet that comes
    ' in parts is kept apart from another tracker's packets in between. With the replica setting on, the stored frames
    ' are marked as replicas.
    <Fact>
    Public Sub EbsFramesAndPacketsAreStoredAndAcknowledged()
        Dim sn As String = New Random().Next(1000, 9999).ToString()
        ConServicio(Sub()
                        Using tracker As TcpClient = Conecta(PuertoEbs), otro As TcpClient = Conecta(PuertoEbs)
                            Dim parte As Byte() = latin1.GetBytes("<packet sq=""40""><msg sn=""" & sn & """ dts=""2024-05-06 10:20:30"" evt=""13""")
                            otro.GetStream().Write(parte, 0, parte.Length)
                            Threading.Thread.Sleep(500)
                            Assert.Equal(Chr(6), Pide(tracker, "S011[#" & sn & "|NBA001]" & Chr(20)))
                            Assert.Equal("<?xml version=""1.0"" encoding=""UTF-8""?><xml_al><msg command=""commit"" sq=""41""/></xml_al>",
                                         Pide(tracker, "<packet sq=""41""><msg sn=""" & sn & """ dts=""2024-05-06 10:20:30"" evt=""12"" evtData=""0x05"" gps="" 10.4806 -66.9036 060524,45 ""/></packet>"))
                            Assert.Contains("sq=""42""", Pide(tracker, "<packet sq=""42""><msg sn=""X" & sn & """ dts=""garbage"" evt=""??""/></packet>"))
                            Assert.Contains("sq=""40""", Pide(otro, " evtData=""0x06""/></packet>"))
                        End Using
                        Dim tramas As String = Db.Scalar("select group_concat(trama order by id separator '') from receiber_serial where tipo = '9' and canal = 'EBS' and trama like '%#" & sn & "|%'")
                        Assert.Equal("S011[#" & sn & "|NBA001]" & Chr(20) & "S011[#" & sn & "|Nda06-05-24ti10:20:301205(10.4806 -66.9036 45 060524)/pi001]" & Chr(20) &
                                     "S011[#" & sn & "|Nda06-05-24ti10:20:301306/pi001]" & Chr(20), tramas)
                        Assert.Equal("0", Db.Scalar("select count(*) from receiber_serial where trama like '%#X" & Left(sn, 3) & "%'"))
                        Assert.Equal("True", Db.Scalar("select estado_ebs from puerto_ip_gps"))
                        Assert.Equal("True,True,True", Db.Scalar("select group_concat(replica order by id) from receiber_serial where tipo = '9' and canal = 'EBS' and trama like '%#" & sn & "|%'"))
                    End Sub, replica:=True)
    End Sub

    ' A SkyPatrol position report (two bytes of length, API 5, command 2, message 1, header 4, mask with bits 0 binary,
    ' 2 modem ID, 8 date, 10 latitude, 11 longitude, 14 time) of a known tag is stored for its account and acknowledged;
    ' a garbled frame gets no answer.
    <Fact>
    Public Sub SkyPatrolReportsOfKnownTagsAreStoredAndAcknowledged()
        Dim tag As String = "TT" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim cuenta As String = New Random().Next(100000, 999999).ToString()
        Db.Exec("insert into tag_gprs (tag, cuenta_mst) values ('" & tag & "', '" & cuenta & "')")
        Dim cuerpo As New List(Of Byte) From {0, 5, 2, &H10, 4, 0, 0, &H4D, 5}
        cuerpo.AddRange(latin1.GetBytes(tag.PadRight(22)))
        cuerpo.AddRange(New Byte() {6, 5, 24})
        For Each valor As UInteger In {10288360UI, UInteger.MaxValue - 66542160UI}
            cuerpo.AddRange(BitConverter.GetBytes(valor).Reverse())
        Next
        cuerpo.AddRange(New Byte() {10, 20, 30})
        cuerpo.InsertRange(0, New Byte() {0, CByte(cuerpo.Count)})
        Try
            ConServicio(Sub()
                            Using tracker As TcpClient = Conecta(PuertoSky)
                                Assert.Equal(New Byte() {0, &HA, 1, 0, &H41, &H43, &H4B}, Pide(tracker, cuerpo.ToArray()))
                                Assert.Empty(Pide(tracker, latin1.GetBytes(Chr(0) & Chr(9) & "garbled!!")))
                            End Using
                            Dim trama As String = Db.Scalar("select trama from receiber_serial where tipo = '9' and canal = 'SKY' and trama like 'S011[#" & cuenta & "|%'")
                            Assert.Matches("^S011\[#" & cuenta & "\|Nda\d\d-\d\d-\d\dti\d\d:\d\d:\d\d\(20240506 \d\d:\d\d:\d\d 10\.480600 -66\.903600\)/pi001\]\x14$", trama)
                            Assert.Equal("True", Db.Scalar("select estado_sky from puerto_ip_gps"))
                            Assert.Equal("True", Db.Scalar("select replica from receiber_serial where tipo = '9' and canal = 'SKY' and trama like 'S011[#" & cuenta & "|%'"))
                        End Sub, replica:=True)
        Finally
            Db.Exec("delete from tag_gprs where tag = '" & tag & "'")
        End Try
    End Sub

    ' The heartbeat: an '@' frame (tipo 1, EBS) every 10 s.
    <Fact>
    Public Sub HeartbeatFramesAreWrittenEveryTenSeconds()
        Dim desde As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        ConServicio(Sub() Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from receiber_serial where id > " & desde & " and trama = '@' and tipo = '1' and canal = 'EBS'") = "2", 25)))
    End Sub

    ' After 30 s without frames one failure alarm (FPRI) goes to temporales and the listener starts again; the count
    ' starts over, so the next second brings no second alarm.
    <Fact>
    Public Sub SilenceRaisesOneFailureAlarmAndRestartsTheListener()
        Dim desde As String = Db.Scalar("select coalesce(max(indice), 0) from temporales")
        Dim alarmas As Func(Of String) = Function() Db.Scalar("select count(*) from temporales where indice > " & desde & " and cuenta_mst = '0000' and prioridad = '1' and codigo = 'FPRI' and descripcion = 'FALLA DE PUERTO DE RECEPCION GPS EBS'")
        ConServicio(Sub()
                        Assert.True(Db.WaitFor(Function() alarmas() = "1", 60), "no failure alarm")
                        Threading.Thread.Sleep(4000)
                        Assert.Equal("1", alarmas())
                        Using tracker As TcpClient = Conecta(PuertoEbs)
                            Assert.Equal(Chr(6), Pide(tracker, "@" & Chr(20)))
                        End Using
                    End Sub)
    End Sub
End Class
