Imports System.Net
Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, the screens around an alarm and the receiver and bitácora screens of the menus,
' behind the licence check (as in AttendTests: what frmpass_Load runs after it, then a login): each screen is opened
' through its opener's handler (the monitor's F9 and menus, frm_events' buttons) and worked through its own handlers.
Public Class AlarmScreensTests
    Implements IDisposable

    Private Shared ReadOnly Ventanas As String() = {"Frm_web1", "Frm_lst_IP", "Frm_web", "frm_cam_list", "frm_img", "Frm_procedimiento_evt", "Frm_Recordatorios1", "Frm_Recordatorios", "frm_seguimiento", "Frm_enlace", "frm_dat_ev", "frm_hist", "frm_Bitacora"}

    Public Sub New()
        Db.Exec("delete from operador where indice = 919")
        Db.Exec("insert into operador (indice, nombre, pasword, a, b, c, d, e, f, g, h) values (919, 'T18 OPERADOR B', 'CLAVE18B', 'True', 'True', 'True', 'True', 'True', 'True', 'True', 'True')")
        Limpia()
        Db.Exec("insert into cliente (nombre, cuenta, maps_google) values ('T18 CLIENTE B', 'T18B', '-2.1894, -79.8891')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion) values ('T18B', '001', 'T18 CLIENTE B', 'T18 OFICINA')")
        Prepara()
        Cierra.Clear()
        If Not Lee(Function() Monitor.Visible) Then
            Entra("919", "CLAVE18B")
            ' The monitor's first timer passes run after the login; an event opened before them fails.
            Thread.Sleep(5000)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For pasada As Integer = 1 To 3
            En(Sub()
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso Ventanas.Contains(x.GetType().Name)).ToList()
                       f.Close()
                   Next
               End Sub)
        Next
        En(Sub()
               If Eventos.Visible Then Eventos.Close()
           End Sub)
        Db.Exec("delete from operador where indice = 919")
        Limpia()
    End Sub

    Private Shared Sub Limpia()
        For Each tabla In {"temporales", "temporales_bkp", "particiones", "horario", "seguimiento", "recordatorio"}
            Db.Exec("delete from " & tabla & " where cuenta_mst = 'T18B'")
        Next
        Db.Exec("delete from cliente where cuenta = 'T18B'")
        Db.Exec("delete from imagenes where cuenta_mst = 'T18B'", "db_img")
        Db.Exec("delete from images_hst where cuenta_mst = 'T18B'", "images_log")
        Db.Exec("delete from historia where cuenta_mst like 'T17%' or cuenta_mst = 'T18B'", "bit_Tellatra")
        Db.Exec("drop table if exists t_T18Bhistoria", "hst_Tellatra")
        Db.Exec("delete from historia where cuenta_mst = 'T18B' or (cuenta_mst = '0000' and descripcion in ('MODIFICA RECEIBER IP', 'MODIFICA RECEIBER GPRS', 'MODIFICA RECEIBER INTERNET'))", "aud_Tellatra")
    End Sub

    Private Shared ReadOnly Property Eventos As Tellatra.frm_events
        Get
            Return Tellatra.My.MyProject.Forms.frm_events
        End Get
    End Property

    Private Shared Function Evento(codigo As String, Optional procedimiento As String = "") As String
        Db.Exec("insert into temporales (fecha, hora, cuenta_mst, nom_cuenta, particion, num_part, tipo, prioridad, codigo, descripcion, color, receptor, linea, estado, procedimiento) values ('18/12/2025', '10:00:00', 'T18B', 'T18 CLIENTE B', 'T18 OFICINA', '001', 'T18 ROBO', '3', '" & codigo & "', 'EVENTO " & codigo & "', '0', '1', '1', '', '" & procedimiento & "')")
        Return Db.Scalar("select max(indice) from temporales where cuenta_mst = 'T18B'")
    End Function

    ' The operator double-clicks the event in the monitor; frm_events opens modally.
    ' (The list is filled and the event double-clicked in one go, so that the monitor's timers can't refill it between.)
    Private Shared Sub Abre(indice As String)
        Ui.BeginInvoke(Sub() DobleClic(indice))
        Assert.True(Db.WaitFor(Function() Lee(Function() Eventos.Visible), 20))
    End Sub

    Private Shared Sub DobleClic(indice As String)
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1)
        Monitor.ListView1.FocusedItem = Monitor.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(9).Text = indice)
        Llama(Monitor, "ListView1_DoubleClick", Monitor.ListView1, EventArgs.Empty)
    End Sub

    ' Runs the opener's handler (which shows a modal screen) and waits until the screen of type T is on screen.
    Private Shared Function Muestra(Of T As Form)(abre As Action) As T
        Ui.BeginInvoke(Sub()
                           Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
                           abre()
                       End Sub)
        Dim forma As T = Nothing
        Assert.True(Db.WaitFor(Function()
                                   forma = Lee(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible))
                                   Return forma IsNot Nothing
                               End Function, 20))
        Return forma
    End Function

    Private Shared Function Foto() As Byte()
        Using bmp As New Drawing.Bitmap(7, 5), ms As New IO.MemoryStream
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ' F9 on the monitor: the client is found by account, its partition chosen, and the closing tolerance of today saved.
    <Fact>
    Public Sub F9FindsTheClientAndSavesTodaysClosingTolerance()
        Db.Exec("insert into horario (cuenta_mst, num_part, particion) values ('T18B', '001', 'T18 OFICINA')")
        Dim hist = Muestra(Of Tellatra.frm_hist)(Sub() Llama(Monitor, "Frmmon_KeyDown", Monitor, New KeyEventArgs(Keys.F9)))
        Dim tolerancia As Date = Today.AddMinutes(25)
        En(Sub()
               hist.TextBox1.Text = "T18B"
               Llama(hist, "TextBox1_KeyDown", hist.TextBox1, New KeyEventArgs(Keys.Enter))
               Dim item = hist.ListView1.Items.Cast(Of ListViewItem).Single()
               item.Selected = True
               hist.ListView1.FocusedItem = item
               hist.DateTimePicker1.Value = tolerancia
               Llama(hist, "Button1_Click", hist.Button1, EventArgs.Empty)
               hist.Close()
           End Sub)
        Dim dia As String = {"lun", "mar", "mie", "jue", "vie", "sab", "dom"}((CInt(Today.DayOfWeek) + 6) Mod 7)
        Assert.Equal("True " & tolerancia.ToString(New Globalization.CultureInfo("es-ES")), Db.Scalar("select concat(ret_cie_activo, ' ', ret_cie_" & dia & ") from horario where cuenta_mst = 'T18B'"))
    End Sub

    ' The link button pulls the partition's pending events: the ticked one goes to the history, the rest back to temporales.
    <Fact>
    Public Sub PulledEventsGoTickedToTheHistoryAndTheRestBackToPending()
        Dim indice As String = Evento("E301")
        Evento("E302")
        Evento("E303")
        Abre(indice)
        Dim enlace = Muestra(Of Tellatra.Frm_enlace)(Sub()
                                                         Eventos.TextBox1.Text = "T18 ENLACE"
                                                         Llama(Eventos, "Button11_Click", Eventos.Button11, EventArgs.Empty)
                                                     End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from temporales where cuenta_mst = 'T18B'"))
        En(Sub()
               enlace.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(3).Text = "E302").Checked = True
               enlace.Close()
           End Sub)
        Assert.Equal("1", Db.Scalar("select count(*) from t_T18Bhistoria where codigo = 'E302' and comentario like '%T18 ENLACE%Enlace%'", "hst_Tellatra"))
        Assert.Equal("E303", Db.Scalar("select group_concat(codigo order by codigo) from temporales where cuenta_mst = 'T18B'"))
    End Sub

    ' frm_dat_ev's history view: the partition's pending events (not the one being attended) and its archived ones, newest first.
    <Fact>
    Public Sub HistoryViewListsPendingAndArchivedEvents()
        Dim indice As String = Evento("E311")
        Evento("E312")
        Tellatra.Module1.hist_dat(New Object() {"T18B", "001", "E310", "T18 ROBO", "3", "EVENTO E310", "T18 CLIENTE B", "T18 OFICINA", "09:00:00", "17/12/2025", "T18 ARCHIVADO", "1", "1", "Sin Clasificar", Nothing})
        Abre(indice)
        Dim vista = Muestra(Of Tellatra.frm_dat_ev)(Sub() Llama(Eventos, "Button1_Click", Eventos.Button1, EventArgs.Empty))
        Dim filas As String = Lee(Function() String.Join("|", vista.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text & " " & i.SubItems(5).Text)))
        En(Sub() vista.Close())
        Assert.Equal("E312 |E310 T18 ARCHIVADO", filas)
    End Sub

    ' Follow-up notes: a note added from the event is stored with the operator and exported to an .xls file.
    <Fact>
    Public Sub FollowUpNoteIsStoredAndExportedToXls()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "T18B_xls")
        If IO.Directory.Exists(carpeta) Then IO.Directory.Delete(carpeta, True)
        IO.Directory.CreateDirectory(carpeta)
        Dim archivo = IO.Path.Combine(carpeta, "seguimiento.xls")
        Abre(Evento("E320"))
        Dim seguimiento = Muestra(Of Tellatra.frm_seguimiento)(Sub() Llama(Eventos, "Button15_Click", Eventos.Button15, EventArgs.Empty))
        Cierra.Add("")
        En(Sub()
               seguimiento.TextBox1.Text = "T18 LLAMAR AL GERENTE"
               Llama(seguimiento, "Button1_Click", seguimiento.Button1, EventArgs.Empty)
               seguimiento.SaveFileDialog1.FileName = archivo
               Llama(seguimiento, "ExportarAExcelToolStripMenuItem_Click", seguimiento, EventArgs.Empty)
               ' A later export whose save dialog is cancelled writes nothing.
               IO.File.Move(archivo, archivo & ".1")
               AceptaArchivos = False
               Llama(seguimiento, "ExportarAExcelToolStripMenuItem_Click", seguimiento, EventArgs.Empty)
               AceptaArchivos = True
               seguimiento.Close()
           End Sub)
        Assert.False(IO.File.Exists(archivo))
        Assert.Equal(Tellatra.Module1.operador_trn, Db.Scalar("select operador from seguimiento where cuenta_mst = 'T18B' and detalle = 'T18 LLAMAR AL GERENTE'"))
        Dim hoja = XDocument.Load(archivo & ".1")
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim filas = hoja.Descendants(ss + "Row").Select(Function(x) x.Elements(ss + "Cell").Select(Function(c) c.Value).ToList()).ToList()
        Assert.Equal(2, filas.Count)
        Assert.Equal("T18 LLAMAR AL GERENTE", filas(1)(filas(0).IndexOf("detalle")))
    End Sub

    ' A reminder added in Frm_Recordatorios (from the client's menu; spell-checked with F7) shows in Frm_Recordatorios1 when an event of the
    ' account is opened on a day it covers.
    <Fact>
    Public Sub ReminderIsStoredAndShownWhenTheAccountsEventOpens()
        Dim avisos_antes As Integer = Avisos
        Dim cliente = Lee(Function() Tellatra.My.MyProject.Forms.frm_client)
        En(Sub()
               cliente.Label1.Text = "T18B"
               cliente.TextBox1.Text = "T18 CLIENTE B"
           End Sub)
        Try
            Modal(Of Tellatra.Frm_Recordatorios)(cliente, "RecordatoriosToolStripMenuItem_Click", Sub(f)
                                                                                                  f.DateTimePicker1.Value = Today
                                                                                                  f.DateTimePicker2.Value = Today.AddDays(1)
                                                                                                  f.TextBox1.Text = "T18 REVISAR SIRENA"
                                                                                                  Llama(f, "TextBox1_KeyDown", f.TextBox1, New KeyEventArgs(Keys.F7))
                                                                                                  Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                                                  f.DateTimePicker1.Value = Today
                                                                                                  f.DateTimePicker2.Value = Today.AddDays(1)
                                                                                                  f.TextBox1.Text = "T18 CAMBIAR BATERIA"
                                                                                                  Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                                                  ' Editing the second reminder leaves the first, of the same dates, as it was.
                                                                                                  f.ListView1.FocusedItem = f.ListView1.Items(1)
                                                                                                  f.ListView1.Items(1).Selected = True
                                                                                                  f.TextBox1.Text = "T18 CAMBIAR BATERIA Y FUENTE"
                                                                                                  Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                                              End Sub)
        Finally
            ' The client screen's default instance was only borrowed as the opener: it goes, so the account screens start afresh.
            En(Sub() Tellatra.My.MyProject.Forms.frm_client = Nothing)
        End Try
        Assert.Equal(avisos_antes, Avisos)
        Assert.Equal(Today.ToString("dd/MM/yyyy") & " T18 REVISAR SIRENA," & Today.ToString("dd/MM/yyyy") & " T18 CAMBIAR BATERIA Y FUENTE",
                     Db.Scalar("select group_concat(concat(fecha_ini, ' ', mensaje) order by indice) from recordatorio where cuenta_mst = 'T18B'"))
        Assert.Equal("2", Db.Scalar("select count(*) from historia where cuenta_mst = 'T18B' and descripcion = 'AGREGA / MODIFICA RECORDATORIO'", "aud_Tellatra"))
        Dim indice As String = Evento("E330")
        Dim aviso = Muestra(Of Tellatra.Frm_Recordatorios1)(Sub() DobleClic(indice))
        Dim texto As String = Lee(Function() aviso.Text & " | " & aviso.TextBox1.Text)
        En(Sub() aviso.Close())
        Assert.Contains("Recordatorio T18 CLIENTE B | ", texto)
        Assert.Contains("Mensaje : T18 REVISAR SIRENA", texto)
    End Sub

    ' The procedure button shows the event's procedure.
    <Fact>
    Public Sub ProcedureButtonShowsTheEventsProcedure()
        Abre(Evento("E340", "T18 LLAMAR A LA POLICIA Y AL GERENTE"))
        Dim procedimiento = Muestra(Of Tellatra.Frm_procedimiento_evt)(Sub() Llama(Eventos, "Button14_Click", Eventos.Button14, EventArgs.Empty))
        Dim texto As String = Lee(Function() procedimiento.TextBox1.Text)
        En(Sub() procedimiento.Close())
        Assert.Equal("T18 LLAMAR A LA POLICIA Y AL GERENTE", texto)
    End Sub

    ' The stored photos: a click on the third saves it to %APPDATA%\tellatra under its stored file name; Mapa opens the
    ' client's place in the map window.
    <Fact>
    Public Sub StoredPhotoIsSavedUnderItsNameAndTheMapOpens()
        Dim bytes As Byte() = Foto()
        Db.Exec("insert into imagenes (cuenta_mst, nom_cuenta, nombre3, ubicacion3) values ('T18B', 'T18 CLIENTE B', 'T18B_patio.png', X'" & BitConverter.ToString(bytes).Replace("-", "") & "')", "db_img")
        Dim datos = IO.Path.Combine(IO.Path.GetTempPath(), "T18B_appdata")
        IO.Directory.CreateDirectory(IO.Path.Combine(datos, "tellatra"))
        Environment.SetEnvironmentVariable("appdata", datos)
        Abre(Evento("E350"))
        Dim fotos = Muestra(Of Tellatra.frm_img)(Sub() Llama(Eventos, "Button5_Click", Eventos.Button5, EventArgs.Empty))
        Dim mapa As String = Lee(Function()
                                     Llama(fotos, "PictureBox4_Click", fotos.PictureBox4, EventArgs.Empty)
                                     Llama(fotos, "MapaToolStripMenuItem_Click", fotos, EventArgs.Empty)
                                     Dim web = Application.OpenForms.OfType(Of Tellatra.Frm_web)().Single(Function(f) f.Visible)
                                     Return web.Text
                                 End Function)
        En(Sub() fotos.Close())
        Assert.Equal(bytes, IO.File.ReadAllBytes(IO.Path.Combine(datos, "tellatra", "T18B_patio.png")))
        Assert.Equal("CUENTA = T18B - CLIENTE = T18 CLIENTE B - -2.1894, -79.8891", mapa)
    End Sub

    ' The photo log of the partition: a click loads the photo from the station's image server
    ' (http://<host_est>:8031/images/<file>; host_est is the settings file's server, this machine here).
    <Fact>
    Public Sub PhotoLogLoadsThePhotoFromTheStationsImageServer()
        Dim bytes As Byte() = Foto()
        Db.Exec("insert into images_hst (cuenta_mst, num_part, fecha, hora, file_ubic) values ('T18B', 1, '18/12/2025', '10:00:00', 'T18B/foto1.png')", "images_log")
        Dim servidor As New HttpListener
        servidor.Prefixes.Add("http://*:8031/images/")
        servidor.Start()
        Dim pedido As String = Nothing
        Dim atiende As New Thread(Sub()
                                      Dim c = servidor.GetContext()
                                      pedido = c.Request.Url.AbsolutePath
                                      c.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                      c.Response.Close()
                                  End Sub) With {.IsBackground = True}
        atiende.Start()
        Try
            Abre(Evento("E360"))
            Dim lista = Muestra(Of Tellatra.frm_cam_list)(Sub() Llama(Eventos, "Button19_Click", Eventos.Button19, EventArgs.Empty))
            Dim imagen As String = Lee(Function()
                                           Dim item = lista.ListView1.Items.Cast(Of ListViewItem).Single()
                                           item.Selected = True
                                           lista.ListView1.FocusedItem = item
                                           Llama(lista, "ListView1_Click", lista.ListView1, EventArgs.Empty)
                                           Return lista.PictureBox1.Image.Width & "x" & lista.PictureBox1.Image.Height
                                       End Function)
            En(Sub() lista.Close())
            Assert.Equal("/images/T18B/foto1.png", pedido)
            Assert.Equal("7x5", imagen)
        Finally
            servidor.Stop()
        End Try
    End Sub

    ' Receiver IP (Configuración menu): IP 1 and IP 2 addresses and ports into the first puerto_ip row, read by the receiver service.
    <Fact>
    Public Sub ReceiverIpScreenWritesTheAddressesAndPortsTheServiceReads()
        Db.Exec("delete from puerto_ip")
        Try
            Modal(Of Tellatra.frm_conf_rec_ip)(Monitor, "ReceiberIPToolStripMenuItem1_Click", Sub(f)
                                                                                                 Dim valores = {"127", "0", "0", "1", "3061", "127", "0", "0", "2", "3062"}
                                                                                                 For i As Integer = 0 To 9
                                                                                                     f.Controls("TextBox" & (i + 1)).Text = valores(i)
                                                                                                 Next
                                                                                                 Llama(f, "SalirToolStripMenuItem_Click", f, EventArgs.Empty)
                                                                                             End Sub)
            Assert.Equal("127.0.0.1:3061 127.0.0.2:3062", Db.Scalar("select concat(ip1,'.',ip2,'.',ip3,'.',ip4,':',puerto,' ',ip5,'.',ip6,'.',ip7,'.',ip8,':',puerto1) from puerto_ip"))
            Modal(Of Tellatra.frm_conf_rec_ip)(Monitor, "ReceiberIPToolStripMenuItem1_Click", Sub(f)
                                                                                                 Assert.Equal("3062", f.TextBox10.Text)
                                                                                                 f.TextBox5.Text = "3071"
                                                                                                 Llama(f, "SalirToolStripMenuItem_Click", f, EventArgs.Empty)
                                                                                             End Sub)
            Assert.Equal("1 3071", Db.Scalar("select concat(count(*), ' ', max(puerto)) from puerto_ip"))
        Finally
            Db.Exec("delete from puerto_ip")
        End Try
    End Sub

    ' Bitácora de novedades: a novelty typed by the operator goes into bit_Tellatra.historia with the operator; Modify
    ' changes it; without the news text nothing is saved.
    <Fact>
    Public Sub BitacoraAddsAndModifiesANovelty()
        Dim avisos_antes As Integer = Avisos
        En(Sub()
               Llama(Monitor, "BitácoraDeNovedadesToolStripMenuItem_Click", Monitor, EventArgs.Empty)
               Dim f = Tellatra.My.MyProject.Forms.frm_Bitacora
               Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
               f.TextBox1.Text = "T17B"
               f.TextBox5.Text = "RONDA"
               Llama(f, "Button2_Click", f.Button2, EventArgs.Empty)
               f.TextBox2.Text = "T17 GARITA"
               f.TextBox7.Text = "T17 PUERTA ABIERTA"
               Llama(f, "Button2_Click", f.Button2, EventArgs.Empty)
               Llama(f, "Button3_Click", f.Button3, EventArgs.Empty)
               f.TextBox7.Text = "T17 PUERTA CERRADA"
               Llama(f, "Button2_Click", f.Button2, EventArgs.Empty)
               f.Close()
           End Sub)
        Assert.Equal(avisos_antes + 1, Avisos)
        Assert.Equal("1 T17 GARITA RONDA T17 PUERTA CERRADA " & Lee(Function() Monitor.Label3.Text), Db.Scalar("select concat_ws(' ', count(*), max(nombre), max(tipo), max(comentario), max(opr)) from historia where cuenta_mst = 'T17B'", "bit_Tellatra"))
    End Sub
    ' Browser cameras (Frm_web1): one opened from the camera list gets the address with the camera's credentials and shows
    ' the list again when closed; an alarm pop-up (named <n>_pop_up_frm) closes without bringing the list up.
    <Fact>
    Public Sub BrowserCameraShowsTheListAgainOnlyWhenOpenedFromIt()
        Dim resultado As String = Lee(Function()
                                          Dim lista = Tellatra.My.MyProject.Forms.Frm_lst_IP
                                          Tellatra.Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Monitor, {"http://127.0.0.1:8081/", "T18B", "T18 CLIENTE B", "T18 PUERTA", "9018_pop_up_frm"})
                                          Dim emergente = Application.OpenForms.OfType(Of Tellatra.Frm_web1)().Single(Function(f) f.Name = "9018_pop_up_frm")
                                          emergente.Close()
                                          Dim tras_emergente As Boolean = lista.Visible
                                          Dim camara As New Tellatra.Frm_web1
                                          camara.cargar_web("http://admin:clave@127.0.0.1:8081", "T18B", "T18 CLIENTE B", "T18 PATIO")
                                          camara.Show()
                                          Dim direccion As String = CType(camara.Controls(0), WebBrowser).Url.ToString()
                                          camara.Close()
                                          Return tras_emergente & " " & direccion & " " & lista.Visible
                                      End Function)
        Assert.Equal("False http://admin:clave@127.0.0.1:8081/ True", resultado)
    End Sub
End Class
