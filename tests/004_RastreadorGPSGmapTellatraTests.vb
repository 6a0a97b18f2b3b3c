Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports Rastreador_GPS_Gmap_Tellatra

' 004 Rastreador GPS Gmap Tellatra. The start runs as 012 runs it (a process with argument "6"); the screens
' run on TellatraUi's thread with a message loop, where the program's default form instances live, after what
' frm_gpsMap_Load does first (base_dat and carga_db); the map refresh is called from another thread, as
' ubicar2 calls it every 10 seconds.
Public Class RastreadorGPSGmapTellatraTests
    Public Sub New()
        En(Sub()
               If Module1.server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then Llama(New frm_gpsMap, "base_dat")
               If Module1.dbs.State = ADODB.ObjectStateEnum.adStateClosed Then Module1.carga_db(Module1.dbs, "tellatra")
           End Sub)
    End Sub

    ' The program's default instance of a form (My.Forms), as its own code reaches it.
    Private Shared Function Instancia(nombre As String) As Form
        Dim proyecto As Type = GetType(frm_gpsMap).Assembly.GetType("My.MyProject")
        Dim forms As Object = proyecto.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty(nombre).GetValue(forms), Form)
    End Function

    Private Shared Function Abierto(Of T As Form)() As T
        Return Lee(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible))
    End Function

    ' Started as 012 starts it, the program reads the settings, opens the database and checks the internet with
    ' GET http://www.google.com/, which its app.config sends to this machine (here the test answers it).
    <Fact>
    Public Sub StartChecksTheInternetThroughItsSetting()
        Dim proxy As New HttpListener
        proxy.Prefixes.Add("http://*:18004/")
        proxy.Start()
        Dim programa As Process = Nothing
        Try
            Dim pedido As IAsyncResult = proxy.BeginGetContext(Nothing, Nothing)
            Dim inicio As New ProcessStartInfo("mono", "Rastreador_GPS_Gmap_Tellatra.exe 6") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
            inicio.EnvironmentVariables("MONO_IOMAP") = "all"
            programa = Process.Start(inicio)
            Assert.True(pedido.AsyncWaitHandle.WaitOne(60000))
            Dim contexto As HttpListenerContext = proxy.EndGetContext(pedido)
            Assert.Equal("http://www.google.com/", contexto.Request.RawUrl)
            contexto.Response.Close()
            Thread.Sleep(2000)
            Assert.False(programa.HasExited)
        Finally
            If programa IsNot Nothing AndAlso Not programa.HasExited Then programa.Kill()
            proxy.Close()
        End Try
    End Sub

    ' Each refresh puts every device with a position on the map, takes positions added since, centres on the
    ' device followed and, with "today" ticked, leaves out positions of other days.
    <Fact>
    Public Sub RefreshShowsTheDevicesPositionsAndFollowsOne()
        Db.Exec("insert into disp_gps (id_disp, name, phone) values ('T004A', 'T004 MOVIL A', '1'), ('T004B', 'T004 MOVIL B', '2'), ('T004C', 'T004 MOVIL C', '3')")
        Db.Exec("insert into gps_reg (id_disp, fecha, hora, latitud, longitud) values ('T004A', '" & Format(Now, "dd/MM/yyyy") & "', '10:20:30', '-0.18', '-78.46'), ('T004B', '01/01/2020', '08:00:00', '-2.19', '-79.88')")
        Dim ventana As Form = Nothing, mapa As GMapControl = Nothing, seguimiento As ComboBox = Nothing, zoom As TrackBar = Nothing, hoy As CheckBox = Nothing
        En(Sub()
               ventana = New Form
               mapa = New GMapControl With {.MinZoom = 2, .MaxZoom = 18}
               seguimiento = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Sorted = True}
               zoom = New TrackBar With {.Minimum = 1, .Maximum = 17, .Value = 12}
               hoy = New CheckBox
               ventana.Controls.AddRange({mapa, seguimiento, zoom, hoy})
               ventana.Show()
           End Sub)
        Dim refresca As Action = Sub() Delegates_ad.mapa_ad.Container.appendText(ventana, mapa, seguimiento, zoom, hoy, seguimiento)
        Dim marcas As Func(Of Dictionary(Of String, PointLatLng)) =
            Function() Lee(Function() mapa.Overlays.SelectMany(Function(o) o.Markers).Where(Function(m) m.ToolTipText.StartsWith("T004")).ToDictionary(Function(m) m.ToolTipText, Function(m) m.Position))
        Try
            refresca()
            Assert.Equal(New PointLatLng(-0.18, -78.46), marcas()("T004 MOVIL A" & vbCrLf & Format(Now, "dd/MM/yyyy") & " 10:20:30"))
            Assert.Equal(New PointLatLng(-2.19, -79.88), marcas()("T004 MOVIL B" & vbCrLf & "01/01/2020 08:00:00"))
            Assert.Equal(12.0, Lee(Function() mapa.Zoom))
            En(Sub() seguimiento.SelectedItem = "T004 MOVIL B")
            Db.Exec("insert into gps_reg (id_disp, fecha, hora, latitud, longitud) values ('T004C', '" & Format(Now, "dd/MM/yyyy") & "', '10:21:00', '-0.2', '-78.5')")
            refresca()
            Assert.Equal(3, marcas().Count)
            Assert.Equal(New PointLatLng(-2.19, -79.88), Lee(Function() mapa.Position))
            En(Sub() hoy.Checked = True)
            refresca()
            Assert.Equal({"T004 MOVIL A", "T004 MOVIL C"}, marcas().Keys.Select(Function(k) k.Split(CChar(vbCr))(0)).OrderBy(Function(k) k))
        Finally
            En(Sub() ventana.Close())
            Db.Exec("delete from gps_reg where id_disp like 'T004%'")
            Db.Exec("delete from disp_gps where id_disp like 'T004%'")
        End Try
    End Sub

    ' Devices > Routes: a route added there is listed, and once the routes screen closes the devices screen
    ' offers it.
    <Fact>
    Public Sub RouteMadeFromTheDevicesScreenIsOfferedThere()
        Dim dispositivos As Form = Lee(Function() Instancia("Frm_dispositivos"))
        Try
            En(Sub() dispositivos.Show())
            Ui.BeginInvoke(Sub() Llama(dispositivos, "RutasToolStripMenuItem_Click", dispositivos, EventArgs.Empty))
            Assert.True(Db.WaitFor(Function() Abierto(Of Frm_rutas)() IsNot Nothing, 10))
            Dim rutas As Frm_rutas = Abierto(Of Frm_rutas)()
            En(Sub()
                   rutas.TextBox1.Text = "T004 RUTA"
                   rutas.TextBox2.Text = "RONDA T004"
                   Llama(rutas, "Button1_Click", rutas, EventArgs.Empty)
               End Sub)
            Dim id As String = Db.Scalar("select id from rutas where nombre = 'T004 RUTA' and descripcion = 'RONDA T004'")
            Assert.Contains({id, "T004 RUTA", "RONDA T004"}, Lee(Function() rutas.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) {i.Text, i.SubItems(1).Text, i.SubItems(2).Text}).ToList()))
            En(Sub() rutas.Close())
            Assert.Contains(id & " - T004 RUTA", Lee(Function() CType(dispositivos, Frm_dispositivos).ComboBox1.Items.Cast(Of String).ToList()))
        Finally
            En(Sub() dispositivos.Close())
            Db.Exec("delete from rutas where nombre = 'T004 RUTA'")
        End Try
    End Sub

    ' Routes > Assign lists the partitions; ticking one assigns the route to it, unticking takes it back.
    <Fact>
    Public Sub AssignGivesTheRouteToTheTickedPartition()
        Db.Exec("insert into rutas (nombre, descripcion) values ('T004 RUTA A', 'RONDA')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion) values ('T004', '01', 'CLIENTE T004', 'BODEGA')")
        Dim id As String = Db.Scalar("select id from rutas where nombre = 'T004 RUTA A'")
        Dim asignada As String = "select concat_ws('|', nm_ruta, nom_cuenta, particion) from rutas_asigned where cuenta_mst = 'T004' and num_part = '01' and id_ruta = '" & id & "'"
        Dim rutas As Frm_rutas = Lee(Function() New Frm_rutas)
        Try
            En(Sub()
                   rutas.Show()
                   Dim ruta As ListViewItem = rutas.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = id)
                   ruta.Selected = True
                   ruta.Focused = True
               End Sub)
            Ui.BeginInvoke(Sub() Llama(rutas, "Button3_Click", rutas, EventArgs.Empty))
            Assert.True(Db.WaitFor(Function() Abierto(Of frm_aplicar_horarios)() IsNot Nothing, 10))
            Dim aplicar As frm_aplicar_horarios = Abierto(Of frm_aplicar_horarios)()
            Dim particion As ListViewItem = Lee(Function() aplicar.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "T004"))
            Assert.False(Lee(Function() particion.Checked))
            En(Sub() particion.Checked = True)
            Assert.Equal("T004 RUTA A|CLIENTE T004|BODEGA", Db.Scalar(asignada))
            En(Sub() particion.Checked = False)
            Assert.Null(Db.Scalar(asignada))
            En(Sub() aplicar.Close())
        Finally
            En(Sub() rutas.Close())
            Db.Exec("delete from rutas_asigned where cuenta_mst = 'T004'")
            Db.Exec("delete from particiones where cuenta_mst = 'T004'")
            Db.Exec("delete from rutas where nombre = 'T004 RUTA A'")
        End Try
    End Sub

    ' The devices screen adds a device with its route and, for a known device id, changes it.
    <Fact>
    Public Sub DevicesScreenSavesTheDeviceAndItsRoute()
        Db.Exec("insert into rutas (nombre, descripcion) values ('T004 RUTA D', 'RONDA')")
        Dim id As String = Db.Scalar("select id from rutas where nombre = 'T004 RUTA D'")
        Dim dispositivo As String = "select concat_ws('|', name, phone, id_ruta, nm_ruta) from disp_gps where id_disp = 'T004D'"
        Dim dispositivos As Frm_dispositivos = Lee(Function() New Frm_dispositivos)
        Try
            En(Sub()
                   dispositivos.Show()
                   dispositivos.TextBox1.Text = "T004D"
                   dispositivos.TextBox2.Text = "T004 MOVIL D"
                   dispositivos.TextBox3.Text = "0990000004"
                   dispositivos.ComboBox1.SelectedItem = id & " - T004 RUTA D"
                   Llama(dispositivos, "Button1_Click", dispositivos, EventArgs.Empty)
               End Sub)
            Assert.Equal("T004 MOVIL D|0990000004|" & id & "|T004 RUTA D", Db.Scalar(dispositivo))
            En(Sub()
                   dispositivos.TextBox1.Text = "T004D"
                   dispositivos.TextBox2.Text = "T004 MOVIL D2"
                   Llama(dispositivos, "Button1_Click", dispositivos, EventArgs.Empty)
               End Sub)
            Assert.Equal("T004 MOVIL D2|||", Db.Scalar(dispositivo))
            Assert.Equal("1", Db.Scalar("select count(*) from disp_gps where id_disp = 'T004D'"))
            Assert.Contains("T004 MOVIL D2", Lee(Function() dispositivos.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToList()))
        Finally
            En(Sub() dispositivos.Close())
            Db.Exec("delete from disp_gps where id_disp = 'T004D'")
            Db.Exec("delete from rutas where nombre = 'T004 RUTA D'")
        End Try
    End Sub

    ' The history screen lists the positions a device reported on the day chosen, from hst_gps.historia.
    <Fact>
    Public Sub HistoryListsTheDevicePositionsOfTheDay()
        Db.Exec("insert into disp_gps (id_disp, name) values ('T004H', 'T004 MOVIL H')")
        Db.Exec("insert into historia (id_disp, fecha, hora, latitud, longitud, descripcion) values ('T004H', '" & Format(Now, "dd/MM/yyyy") & "', '09:00:00', '-0.1', '-78.4', 'T004 SALIDA'), ('T004H', '01/01/2020', '09:00:00', '-0.2', '-78.5', 'T004 OTRO DIA')", "hst_gps")
        Dim historial As frm_gps_hst = Lee(Function() New frm_gps_hst)
        Try
            En(Sub()
                   historial.Show()
                   historial.ComboBox1.SelectedItem = "T004H - T004 MOVIL H"
                   historial.DateTimePicker1.Value = Today
                   Llama(historial, "Button1_Click", historial, EventArgs.Empty)
               End Sub)
            Assert.Equal({{Format(Now, "dd/MM/yyyy"), "09:00:00", "-0.1", "-78.4", "T004 SALIDA"}.ToList()},
                         Lee(Function() historial.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToList()).ToList()))
        Finally
            En(Sub() historial.Close())
            Db.Exec("delete from historia where id_disp = 'T004H'", "hst_gps")
            Db.Exec("delete from disp_gps where id_disp = 'T004H'")
        End Try
    End Sub

    ' Route names and descriptions are typed in capitals; quotes are swallowed, other punctuation passes.
    <Fact>
    Public Sub RouteFieldsTakeCapitalsAndNoQuotes()
        Dim rutas As Frm_rutas = Lee(Function() New Frm_rutas)
        Dim tecla As Func(Of Char, String) = Function(c)
                                                 Dim e As New KeyPressEventArgs(c)
                                                 Llama(rutas, "TextBox1_KeyPress", rutas.TextBox1, e)
                                                 Return If(e.Handled, "", e.KeyChar.ToString)
                                             End Function
        Assert.Equal("A1,- ", String.Concat("a1,- '""".Select(Function(c) tecla(c))))
    End Sub
End Class
