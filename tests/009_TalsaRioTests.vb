Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Text

' 009 TalsaRio runs once for the class (Servicio): the first puerto_ip row it reads puts each TCP/UDP receiver on a
' port of this machine and the puerto row its serial ports on COM51-COM58 (SerialPort stand-in: TCP 61051-61058);
' the tests play the panels, the serial devices and the relays (TalsaRio.exe.config points those at 127.0.0.1).
Public Class TalsaRioTests
    Implements IClassFixture(Of TalsaRioTests.Servicio)

    Public Class Servicio
        Implements IDisposable
        Public ReadOnly Desde As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        Public ReadOnly DesdeTemporal As String = Db.Scalar("select coalesce(max(indice), 0) from temporales")

        Public Sub New()
            Detener()
            Db.Exec("delete from puerto_ip")
            Db.Exec("insert into puerto_ip (puerto_ip3_dsc, dsc_ip3, puerto_pm, activo_pm, puerto_netio, activo_netio, puerto_ademco_listen, ademco_listen, " &
                    "puerto_ip3_risco, risco, puerto_ip3_sia, sia_ip3, puerto_dsc_ck, puerto_ip_ademco, ip1_ademco, ip2_ademco, ip3_ademco, ip4_ademco, puerto, puerto_sia_bosch_1) " &
                    "values ('39001', 'True', '39002', 'True', '39003', 'True', '39004', 'True', '39005', 'True', '39006', 'True', '39008', '39009', '127', '0', '0', '1', '39010', 'True')")
            ' Serial ports COM51 to COM58: 1 SurGard, 2 FBI, 3 D6500, 4 SIA, 5 Ademco, 6 Silent, 7 FBI, 8 voice modem.
            Db.Exec("delete from puerto")
            Dim columnas As String = "", valores As String = ""
            Dim formatos As String() = {"surgard", "fbi", "d6500", "sia", "ademco", "silent", "fbi", "modem_pto"}
            For n As Integer = 1 To 8
                columnas &= If(n > 1, ", ", "") & "puerto" & n & ", velocidad" & n & ", pariedad" & n & ", num_bits" & n & ", bits" & n & ", " & formatos(n - 1) & n
                valores &= If(n > 1, ", ", "") & "'COM5" & n & "', '9600', 'Ninguno', '8', '1', 'True'"
            Next
            Db.Exec("insert into puerto (" & columnas & ") values (" & valores & ")")
            Dim lineas(8) As TcpListener
            For n As Integer = 1 To 8
                lineas(n) = New TcpListener(IPAddress.Loopback, 61050 + n)
                lineas(n).Start()
            Next
            Call New ServiceController("TalsaRio").Start()
            Assert.True(Db.WaitFor(Function() Envia(39001, "") IsNot Nothing, 60), "TalsaRio does not listen")
            For n As Integer = 1 To 8
                Dim t As Task(Of TcpClient) = lineas(n).AcceptTcpClientAsync()
                Assert.True(t.Wait(20000), "COM5" & n & " is not opened")
                Serial(n) = t.Result
                Serial(n).GetStream().ReadTimeout = 2000
                lineas(n).Stop()
            Next
        End Sub

        ' The device end of each serial port.
        Public ReadOnly Serial(8) As TcpClient

        Public Sub Dispose() Implements IDisposable.Dispose
            Detener()
            For n As Integer = 1 To 8
                If Serial(n) IsNot Nothing Then Serial(n).Close()
            Next
            Db.Exec("delete from puerto_ip")
            Db.Exec("delete from puerto")
            Db.Exec("delete from receiber_serial where id > " & Desde)
            Db.Exec("delete from temporales where indice > " & DesdeTemporal)
        End Sub

        Private Shared Sub Detener()
            Dim sc As New ServiceController("TalsaRio")
            sc.Stop()
            Db.WaitFor(Function()
                           sc.Refresh()
                           Return sc.Status = ServiceControllerStatus.Stopped
                       End Function, 30)
        End Sub
    End Class

    Private ReadOnly ejecucion As Servicio

    Public Sub New(ejecucion As Servicio)
        Me.ejecucion = ejecucion
    End Sub

    ' Sends text to a TCP receiver and returns what it answers within a second ("" for no answer, Nothing when no
    ' connection is taken).
    Private Shared Function Envia(puerto As Integer, texto As String, Optional intentos As Integer = 20) As String
        Try
            Using cliente As New TcpClient("127.0.0.1", puerto)
                Dim flujo As NetworkStream = cliente.GetStream()
                Dim datos As Byte() = Encoding.UTF8.GetBytes(texto)
                flujo.Write(datos, 0, datos.Length)
                flujo.ReadTimeout = 1000
                Dim buffer(1023) As Byte
                Try
                    Return Encoding.UTF8.GetString(buffer, 0, flujo.Read(buffer, 0, buffer.Length))
                Catch ex As IO.IOException
                    Return ""
                End Try
            End Using
        Catch ex As SocketException
            ' A listener that the service is restarting answers again within seconds.
            If intentos = 0 Then Return Nothing
            Threading.Thread.Sleep(500)
            Return Envia(puerto, texto, intentos - 1)
        End Try
    End Function

    ' The frames (at least cuantas, waited for) of one canal holding the test's account number, as tipo:trama separated by ";".
    Private Function Tramas(canal As String, cuenta As String, Optional cuantas As Integer = 1) As String
        Dim donde As String = " from receiber_serial where canal = '" & canal & "' and trama like '%" & cuenta & "%' and id > " & ejecucion.Desde
        Db.WaitFor(Function() CInt(Db.Scalar("select count(*)" & donde)) >= cuantas, 10)
        Return Db.Scalar("select group_concat(concat(tipo, ':', trama) order by id separator ';')" & donde)
    End Function

    ' DSC IP3 listener: ACK per read, the frame stored as canal IP3, and the reconnect request conectar_ip3 cleared.
    <Fact>
    Public Sub DscListenerStoresFramesAndClearsItsReconnectRequest()
        Db.Exec("update puerto_ip set conectar_ip3 = 'True'")
        Dim respuesta As String = Nothing
        Db.WaitFor(Function()
                       respuesta = Envia(39001, "5010 189001E13001003" & Chr(20))
                       Return respuesta IsNot Nothing
                   End Function, 10)
        Assert.Equal(Chr(6), respuesta)
        Assert.Equal("1:5010 189001E13001003" & Chr(20), Tramas("IP3", "9001"))
        Assert.True(Db.WaitFor(Function() Db.Scalar("select conectar_ip3 from puerto_ip") = "False", 10))
    End Sub

    ' Power Manage: one read holding two frames gives two rows (tipo 15), split after each Chr(20).
    <Fact>
    Public Sub PowerManageSplitsAReadIntoFrames()
        Assert.Equal(Chr(6), Envia(39002, "5011 189002E13001003" & Chr(20) & "5011 189002E13002004" & Chr(20)))
        Assert.Equal("15:5011 189002E13001003" & Chr(20) & ";15:5011 189002E13002004" & Chr(20), Tramas("PM", "9002", 2))
    End Sub

    ' Netio: the payload between "|05=" and the next "|" is stored; the panel gets the relay's answer.
    <Fact>
    Public Sub NetioStoresThePayloadAndReturnsTheRelayAnswer()
        Dim relay As New TcpListener(IPAddress.Loopback, 8335)
        relay.Start()
        Try
            Dim recibido As String = Nothing
            Dim hilo As New Threading.Thread(Sub()
                                                 Using c As TcpClient = relay.AcceptTcpClient()
                                                     Dim b(1023) As Byte
                                                     recibido = Encoding.UTF8.GetString(b, 0, c.GetStream().Read(b, 0, b.Length))
                                                     c.GetStream().Write(Encoding.UTF8.GetBytes("RELAY-OK"), 0, 8)
                                                 End Using
                                             End Sub)
            hilo.Start()
            Dim trama As String = "ID|01=7|05=5011 189003E13001003|06=1|"
            Assert.Equal("RELAY-OK", Envia(39003, trama))
            Assert.Equal(trama, recibido)
            Assert.Equal("16:5011 189003E13001003", Tramas("NETIO", "9003"))
        Finally
            relay.Stop()
        End Try
    End Sub

    ' A Netio read whose "|05=" field is not closed is logged as the code does and nothing is stored.
    <Fact>
    Public Sub MalformedNetioFrameIsLoggedNotStored()
        Dim errores As String = Db.Scalar("select count(*) from errors_hst where evento = 'Receiber - frm_rec_IP3_netio - procesa_evt_netio'", "errors_log")
        Envia(39003, "ID|05=5011 189004E1300")
        Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from errors_hst where evento = 'Receiber - frm_rec_IP3_netio - procesa_evt_netio'", "errors_log") <> errores, 10))
        Assert.Equal("0", Db.Scalar("select count(*) from receiber_serial where trama like '%9004%' and id > " & ejecucion.Desde))
    End Sub

    ' Ademco listener: CR-terminated frames, canal ADEMCO LISTEN IP1, tipo 2.
    <Fact>
    Public Sub AdemcoListenerStoresCrFrames()
        Assert.Equal(Chr(6), Envia(39004, "9005 18 E13001003" & vbCr))
        Assert.Equal("2:9005 18 E13001003" & vbCr, Tramas("ADEMCO LISTEN IP1", "9005"))
    End Sub

    ' Ademco IP client: on conectar_ademco_ip1 the service connects to the panel, ACKs its frame, stores it and clears
    ' the request in puerto_ip.
    <Fact>
    Public Sub AdemcoClientReadsThePanelAndClearsItsReconnectRequest()
        Dim panel As New TcpListener(IPAddress.Loopback, 39009)
        panel.Start()
        Try
            Db.Exec("update puerto_ip set conectar_ademco_ip1 = 'True'")
            Dim t As Task(Of TcpClient) = panel.AcceptTcpClientAsync()
            Assert.True(t.Wait(15000), "the service does not connect")
            Using c As TcpClient = t.Result
                c.GetStream().Write(Encoding.UTF8.GetBytes("9006 18 E13001003" & vbCr), 0, 18)
                c.GetStream().ReadTimeout = 5000
                Assert.Equal(6, c.GetStream().ReadByte())
                Assert.Equal("2:9006 18 E13001003" & vbCr, Tramas("ADEMCO IP1", "9006"))
                Assert.True(Db.WaitFor(Function() Db.Scalar("select concat(estado_ademco_ip1, conectar_ademco_ip1) from puerto_ip") = "TrueFalse", 10))
            End Using
        Finally
            panel.Stop()
        End Try
    End Sub

    ' DSC UDP: each datagram goes to the upstream receiver and its answer back to the panel; an Nri frame is stored
    ' as SIA text, a long one by its last 16 Contact ID digits.
    <Fact>
    Public Sub DscUdpRelaysAndStoresNriAndContactIdFrames()
        Using arriba As New UdpClient(New IPEndPoint(IPAddress.Loopback, 3061)), panel As New UdpClient(0)
            Dim hilo As New Threading.Thread(Sub()
                                                 For i As Integer = 1 To 2
                                                     Dim origen As New IPEndPoint(IPAddress.Any, 0)
                                                     arriba.Receive(origen)
                                                     arriba.Send(Encoding.UTF8.GetBytes("UP-OK"), 5, origen)
                                                 Next
                                             End Sub)
            hilo.IsBackground = True
            hilo.Start()
            panel.Client.ReceiveTimeout = 5000
            Dim destino As New IPEndPoint(IPAddress.Loopback, 39008)
            panel.Send(Encoding.UTF8.GetBytes("#9007Nri01/CL@"), 14, destino)
            Assert.Equal("UP-OK", Encoding.UTF8.GetString(panel.Receive(destino)))
            Threading.Thread.Sleep(1000)
            panel.Send(Encoding.UTF8.GetBytes("DSCSGIP000100009008181130010030"), 31, destino)
            Assert.Equal("1:S01001[#9007|Nr001/CL]" & Chr(20), Tramas("DSC", "9007"))
            Assert.Equal("1:50000009008E13001003" & Chr(20), Tramas("DSC", "9008"))
            ' Unanswered upstream, the relay stops waiting and logs it.
            Dim errores As String = "select count(*) from errors_hst where evento = 'Receiber - Envia_DSC'"
            Dim antes As Integer = CInt(Db.Scalar(errores, "errors_log"))
            Threading.Thread.Sleep(1000)
            panel.Send(Encoding.UTF8.GetBytes("SIN RESPUESTA"), 13, destino)
            Assert.True(Db.WaitFor(Function() CInt(Db.Scalar(errores, "errors_log")) > antes, 10))
        End Using
    End Sub

    ' Risco listener: SurGard frames, tipo 1, ACK per read.
    <Fact>
    Public Sub RiscoListenerStoresSurGardFrames()
        Assert.Equal(Chr(6), Envia(39005, "5012 189009E13001003" & Chr(20)))
        Assert.Equal("1:5012 189009E13001003" & Chr(20), Tramas("RISCO", "9009"))
    End Sub

    ' SIA listener: a heartbeat is answered and not stored, an event is stored as tipo 7; both get the SIA reply.
    <Fact>
    Public Sub SiaListenerStoresEventsAndAnswersHeartbeats()
        Assert.Equal("0101 0001[]" & Chr(19) & "[]" & Chr(19), Envia(39006, "0101 0001[]" & Chr(19)))
        Assert.Equal("01010 0001[#9010[]" & Chr(19), Envia(39006, "01010 0001[#9010|NBA01]" & Chr(19)))
        Assert.Equal("7:01010 0001[#9010|NBA01]", Tramas("SIA", "9010"))
    End Sub

    ' Supervision: a Bosch SIA channel with no frames raises the failure alarm after about a minute, and the reconnect
    ' logs that Receiber.exe cannot be started.
    <Fact>
    Public Sub SilentBoschChannelRaisesAFailureAlarm()
        Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from temporales where cuenta_mst = '0000' and codigo = 'FPRI - SIA BOSCH 1' and indice > " & ejecucion.DesdeTemporal) <> "0", 90))
        Assert.Equal("FALLA DE PUERTO DE RECEPCION SIA BOSCH1", Db.Scalar("select tipo from temporales where codigo = 'FPRI - SIA BOSCH 1' and indice > " & ejecucion.DesdeTemporal))
        Assert.NotEqual("0", Db.Scalar("select count(*) from errors_hst where evento = 'Servicio Receiber - Receiber_SIA_Bosch - conecte_SIA_Bosch'", "errors_log"))
    End Sub

    ' Heartbeat: an '@' row of canal IP every ten passes, and control_servicios.carga_ip_rcb kept 'True'.
    <Fact>
    Public Sub WritesItsHeartbeat()
        Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from receiber_serial where canal = 'IP' and trama = '@' and id > " & ejecucion.Desde) <> "0", 70))
        Assert.Equal("True", Db.Scalar("select carga_ip_rcb from control_servicios"))
    End Sub

    ' Writes a frame on a serial line and returns what the service answers within two seconds.
    Private Function Linea(n As Integer, trama As String) As String
        Dim flujo As NetworkStream = ejecucion.Serial(n).GetStream()
        Dim datos As Byte() = Encoding.GetEncoding(28591).GetBytes(trama)
        flujo.Write(datos, 0, datos.Length)
        Dim buffer(1023) As Byte
        Try
            Return Encoding.GetEncoding(28591).GetString(buffer, 0, flujo.Read(buffer, 0, buffer.Length))
        Catch ex As IO.IOException
            Return ""
        End Try
    End Function

    <Fact>
    Public Sub SerialSurGardFrameIsStoredAndAcknowledged()
        Assert.Equal(Chr(6), Linea(1, "5011 189101E13001003" & Chr(20)))
        Assert.Equal("1:5011 189101E13001003" & Chr(20), Tramas("S1", "9101"))
        Assert.Equal("5011 189101E13001003" & Chr(20), Db.Scalar("select mensaje1 from puerto"))
    End Sub

    ' FBI frames end in CR and get the ACK.
    <Fact>
    Public Sub SerialFbiFrameIsStoredAndAcknowledged()
        Assert.Equal(Chr(6), Linea(2, "9102 18 E13001003" & vbCr))
        Assert.Equal("3:9102 18 E13001003" & vbCr, Tramas("S2", "9102"))
    End Sub

    <Fact>
    Public Sub SerialD6500FrameIsStoredAndAcknowledged()
        Assert.Equal(Chr(6), Linea(3, "5011 189103E13001003" & Chr(20)))
        Assert.Equal("5:5011 189103E13001003" & Chr(20), Tramas("S3", "9103"))
    End Sub

    ' SIA: a heartbeat is answered and not stored; an event is stored and answered with trama_sia1.
    <Fact>
    Public Sub SerialSiaStoresEventsAndAnswersHeartbeats()
        Assert.Equal("0101 0001[]" & Chr(19) & "[]" & Chr(19), Linea(4, "0101 0001[]" & Chr(19)))
        Assert.Equal("01010 0001[#9104[]" & Chr(19), Linea(4, "01010 0001[#9104|NBA01]" & Chr(19)))
        Assert.Equal("7:01010 0001[#9104|NBA01]", Tramas("S4", "9104"))
    End Sub

    ' Port 5's handler (written for the project) on Ademco frames.
    <Fact>
    Public Sub SerialAdemcoFrameIsStoredAndAcknowledged()
        Assert.Equal(Chr(6), Linea(5, "9105 18 E13001003" & vbCr))
        Assert.Equal("2:9105 18 E13001003" & vbCr, Tramas("S5", "9105"))
    End Sub

    ' Port 6's handler on Silent frames: quotes become '*'; a heartbeat (stars ten apart, then 0000) is only ACKed.
    <Fact>
    Public Sub SerialSilentStoresEventsAndAcknowledgesHeartbeats()
        Assert.Equal(Chr(6), Linea(6, """123456789""0000" & vbCr))
        Assert.Equal(Chr(6), Linea(6, "9106 ""ALARMA"" ZONA 1" & vbCr))
        Assert.Equal("4:9106 *ALARMA* ZONA 1" & vbCr, Tramas("S6", "9106"))
    End Sub

    ' Port 7 reads FBI frames with a 20 ms pause per character.
    <Fact>
    Public Sub SerialPort7ReadsFbiFrames()
        Assert.Equal(Chr(6), Linea(7, "9107 18 E13001003" & vbCr))
        Assert.Equal("3:9107 18 E13001003" & vbCr, Tramas("S7", "9107"))
    End Sub

    ' Modem mode: the modem is set to voice mode, a ring is answered, and 16 Contact ID digits become a frame.
    <Fact>
    Public Sub ModemPortAnswersTheCallAndStoresContactId()
        Dim recibido As String = Linea(8, Chr(16) & "R")
        Db.WaitFor(Function()
                       recibido &= Linea(8, "")
                       Return recibido.Contains("at+vts=[2300,0,10]")
                   End Function, 10)
        Assert.Contains("at+fclass=8" & vbCrLf, recibido)
        Assert.Contains("at+vls=1" & vbCrLf, recibido)
        Linea(8, String.Concat("9108181130010035".Select(Function(c) Chr(16) & c)))
        Assert.Equal("1:50000009108E13000003" & Chr(20), Tramas("S-MODEM", "9108"))
    End Sub

    ' desconectar on any instance stops the running listener, so the port can be taken again.
    <Fact>
    Public Sub DesconectarFreesTheListenerPort()
        Dim servidor As New TalsaRio.pm_Socket
        servidor.IniciarServidorAsync_pm(39020)
        Assert.Throws(Of SocketException)(Sub() Call New TcpListener(IPAddress.Any, 39020).Start())
        Call New TalsaRio.pm_Socket().desconectar()
        Dim otro As New TcpListener(IPAddress.Any, 39020)
        otro.Start()
        otro.Stop()
    End Sub
End Class
