Imports System.Reflection
Imports System.ServiceProcess
Imports System.Threading
Imports System.Windows.Forms

' 011 tryicon. The tray (Form1) is made once, as its start makes it; the tests call its menu handlers as the
' menu calls them and read what the menus and the screens they open show.
Public Class TryiconTests
    Implements IClassFixture(Of TryiconTests.Arranque)

    ' The tray, started once for the class as its start makes it.
    Public Class Arranque
        Implements IDisposable
        Public ReadOnly Inicio As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        Public ReadOnly Bandeja As New tryicon.Form1

        Public Sub New()
            ' The heartbeat thread never ends; as a background thread it lets the test run end.
            CType(GetType(tryicon.Form1).GetField("thread_conexion", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Bandeja), Thread).IsBackground = True
        End Sub

        ' The icon leaves the tray while the display connection is still open (its finalizer comes too late).
        Public Sub Dispose() Implements IDisposable.Dispose
            Bandeja.NotifyIcon1.Dispose()
        End Sub
    End Class

    Private Shared Bandeja As tryicon.Form1
    Private ReadOnly Inicio As String

    Public Sub New(arranque As Arranque)
        Bandeja = arranque.Bandeja
        Inicio = arranque.Inicio
    End Sub

    Private Shared Sub Menu(handler As String)
        Llama(Bandeja, handler, Bandeja, EventArgs.Empty)
    End Sub

    Private Shared Function Item(name As String) As ToolStripMenuItem
        Return CType(GetType(tryicon.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Bandeja), ToolStripMenuItem)
    End Function

    Private Shared Function Fila(list As ListView, columna As Integer, texto As String) As String()
        Return list.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(columna).Text = texto).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartBuildsTheMenusAndSendsTheHeartbeat()
        Assert.Equal({"Servicio Control Tellatra", "Servicio Receiber Tellatra", "Servicio Correo Tellatra", "Servicio SMS Tellatra",
                      "Servicio Telegram Tellatra", "Receiber GPS", "Web_Conf", "Salir"},
                     Bandeja.NotifyIcon1.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        ' The language read from the settings file is the one the other screens read.
        Assert.Equal("Español", tryicon.Module1.idioma)
        Assert.Equal("3", Db.Scalar("select count(*) from information_schema.tables where table_schema = 'sms_msj_hst' and table_name in ('sms_msj_hst', 'correos_hst', 'whats_msj_hst')"))
        Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from receiber_serial where trama = '@' and tipo = '1' and canal = 'IP1' and id > " & Inicio) <> "0", 75))
        Db.Exec("delete from receiber_serial where trama = '@' and canal = 'IP1' and id > " & Inicio)
    End Sub

    <Fact>
    Public Sub MailServiceStartsAndStopsFromItsMenu()
        Dim correo As New ServiceController("Tellatra Mail")
        Dim pid As String = ""
        Try
            Menu("menu_correo_opnened")
            Assert.True(Item("menu_correo_start").Enabled)
            Assert.False(Item("menu_correo_stop").Enabled)
            Menu("start_correo_click")
            pid = IO.File.ReadAllText("/tmp/PrinoRel.lock").Trim()
            Assert.Equal("Servicio Tellatra Mail Iniciado..!", Bandeja.NotifyIcon1.BalloonTipText)
            Menu("menu_correo_opnened")
            Assert.False(Item("menu_correo_start").Enabled)
            Assert.True(Item("menu_correo_stop").Enabled)
            Menu("stop_correo_click")
            correo.Refresh()
            Assert.Equal(ServiceControllerStatus.Stopped, correo.Status)
            Assert.Equal("Servicio Tellatra Mail Detenido..!", Bandeja.NotifyIcon1.BalloonTipText)
        Finally
            correo.Stop()
            ' A service that outlives its stop is ended by the service manager stand-in within 20 s.
            Db.WaitFor(Function() pid = "" OrElse Not IO.Directory.Exists("/proc/" & pid), 30)
        End Try
    End Sub

    <Fact>
    Public Sub ReceiverStateShowsItsLastMessage()
        Db.Exec("delete from puerto_ip")
        Db.Exec("insert into puerto_ip (estado_ip3, mensaje_ip3, estado_ademco_ip1) values ('False', 'sin enlace t011', 'False')")
        Try
            Menu("menu_receiber_ip3_opnened")
            Assert.Equal("Receiber IP 3 - sin enlace t011", Bandeja.NotifyIcon1.BalloonTipText)
            Bandeja.NotifyIcon1.BalloonTipText = ""
            Menu("mensaje_receiber_ip3_click")
            Assert.Equal("Receiber IP 3 - sin enlace t011", Bandeja.NotifyIcon1.BalloonTipText)
            ' Each receiver's submenu shows its own state.
            Menu("menu_receiber_ademco_ip_opnened")
            Assert.NotNull(Item("menu_receiber_ademco_ip_status").Image)
        Finally
            Db.Exec("delete from puerto_ip")
        End Try
    End Sub

    ' IP3's Start sets the flag the receiver service (009) reads.
    <Fact>
    Public Sub ReceiverStartAsksTheReceiverToReconnect()
        Db.Exec("delete from puerto_ip")
        Db.Exec("insert into puerto_ip (conectar_ip3) values ('False')")
        Try
            Menu("start_receiber_ip3_click")
            Assert.Equal("True", Db.Scalar("select conectar_ip3 from puerto_ip"))
        Finally
            Db.Exec("delete from puerto_ip")
        End Try
    End Sub

    <Fact>
    Public Sub ReceiverHistoryListsTheNewestRowsFirst()
        Db.Exec("create database if not exists Receiver_DSC_listen", "information_schema")
        Db.Exec("CREATE TABLE if not exists receiber_hst (fecha VARCHAR(255) NULL, hora VARCHAR(255) NULL, mensaje text NULL, evento VARCHAR(255) NULL, id serial, temp3 VARCHAR(255) NULL, temp1 VARCHAR(255) NULL, temp2 VARCHAR(255) NULL, temp4 VARCHAR(255) NULL)", "Receiver_DSC_listen")
        Db.Exec("insert into receiber_hst (fecha, hora, mensaje) values ('01/02/2025', '10:00:00', 't011 primero'), ('01/02/2025', '10:00:05', 't011 segundo')", "Receiver_DSC_listen")
        Try
            Menu("revisar_receiber_ip3_click")
            Dim form As tryicon.Frm_hst_receivers = tryicon.My.MyProject.Forms.Frm_hst_receivers
            Assert.Equal("HST - DSC IP 3 LISTEN", form.Text)
            Assert.Equal({"t011 segundo", "t011 primero"}, form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).Where(Function(m) m.StartsWith("t011")))
            Assert.Equal({"01/02/2025", "10:00:05", "t011 segundo"}, Fila(form.ListView1, 2, "t011 segundo").Take(3))
            form.Close()
        Finally
            Db.Exec("delete from receiber_hst where mensaje like 't011 %'", "Receiver_DSC_listen")
        End Try
    End Sub

    <Fact>
    Public Sub SmsHistoryShowsNewRowsAndDropsDeletedOnes()
        Db.Exec("insert into sms_msj_hst (modem, fecha, hora, mensaje) values ('Modem 1', '2025-02-01', '10:20:30', 't011 sms')", "sms_msj_hst")
        Dim id As String = Db.Scalar("select max(id) from sms_msj_hst where mensaje = 't011 sms'", "sms_msj_hst")
        Try
            Menu("hst_sms_click")
            Dim form As tryicon.frm_sms = tryicon.My.MyProject.Forms.frm_sms
            Assert.Equal({"Modem 1", "01/02/2025", "10:20:30", "t011 sms", id}, Fila(form.ListView1, 4, id))
            Db.Exec("delete from sms_msj_hst where id = " & id, "sms_msj_hst")
            Llama(form, "Timer1_Tick", form, EventArgs.Empty)
            Assert.DoesNotContain(id, form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text))
            form.Close()
        Finally
            Db.Exec("delete from sms_msj_hst where mensaje = 't011 sms'", "sms_msj_hst")
        End Try
    End Sub

    ' The mail history checks each listed row again through a parameterised Command.
    <Fact>
    Public Sub MailHistoryShowsNewRowsAndDropsDeletedOnes()
        Db.Exec("insert into correos_hst (fecha, hora, mensaje) values ('2025-02-01', '08:09:10', 't011 correo')", "sms_msj_hst")
        Dim id As String = Db.Scalar("select max(id) from correos_hst where mensaje = 't011 correo'", "sms_msj_hst")
        Try
            Menu("hst_correo_click")
            Dim form As tryicon.frm_correo = tryicon.My.MyProject.Forms.frm_correo
            Assert.Equal({"01/02/2025", "08:09:10", "t011 correo", id}, Fila(form.ListView1, 3, id))
            Db.Exec("delete from correos_hst where id = " & id, "sms_msj_hst")
            Llama(form, "Timer1_Tick", form, EventArgs.Empty)
            Assert.DoesNotContain(id, form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text))
            form.Close()
        Finally
            Db.Exec("delete from correos_hst where mensaje = 't011 correo'", "sms_msj_hst")
        End Try
    End Sub

    <Fact>
    Public Sub TelegramHistoryShowsTheRows()
        Db.Exec("insert into whats_msj_hst (fecha, hora, mensaje) values ('2025-02-01', '23:58:59', 't011 telegram')", "sms_msj_hst")
        Dim id As String = Db.Scalar("select max(id) from whats_msj_hst where mensaje = 't011 telegram'", "sms_msj_hst")
        Try
            Menu("hst_telegram_click")
            Dim form As tryicon.frm_telegram = tryicon.My.MyProject.Forms.frm_telegram
            Assert.Equal({"01/02/2025", "23:58:59", "t011 telegram", id}, Fila(form.ListView1, 3, id))
            form.Close()
        Finally
            Db.Exec("delete from whats_msj_hst where mensaje = 't011 telegram'", "sms_msj_hst")
        End Try
    End Sub

    ' Assign gives the request a one-time password, queues it by mail (correos) and opens the accounts list.
    <Fact>
    Public Sub AssigningWebAccessQueuesTheKeyByMail()
        Db.Exec("insert into accesso_php (cuenta, nombres, apellidos, usuario, correo) values ('t011', 'Ana', 'Diaz', 'ana011', 'ana011@example.com')")
        Dim id As String = Db.Scalar("select id from accesso_php where usuario = 'ana011'")
        Dim cuentas As String() = Nothing
        Dim cierra As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler cierra.Tick, Sub()
                                    For Each dialogo As tryicon.Frm_cuentas In Application.OpenForms.OfType(Of tryicon.Frm_cuentas)().ToList()
                                        cuentas = Fila(dialogo.ListView1, 1, "ana011")
                                        dialogo.Close()
                                    Next
                                End Sub
        Try
            Menu("web_conf_menu_click")
            Dim form As tryicon.Frm_pri = tryicon.My.MyProject.Forms.Frm_pri
            Llama(form, "Timer1_Tick", form, EventArgs.Empty)
            Dim solicitud As ListViewItem = form.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(8).Text = id)
            Assert.Equal({"Ana", "Diaz", "", "", "ana011", "ana011@example.com"}, solicitud.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(6).Select(Function(s) s.Text))
            solicitud.Selected = True
            solicitud.Focused = True
            cierra.Start()
            Llama(form, "Button1_Click", form, EventArgs.Empty)
            cierra.Stop()
            Dim clave As String = Db.Scalar("select clave from accesso_php where id = " & id)
            Assert.InRange(CLng(clave), 11111112L, 100000000L)
            Assert.Equal(clave, Db.Scalar("select codigo from correos where mail = 'ana011@example.com'"))
            Assert.Equal("Usuario: ana011" & vbCrLf & "Password: " & clave & vbCrLf, Db.Scalar("select descripcion from correos where mail = 'ana011@example.com'"))
            Assert.Equal({id, "ana011", "Diaz Ana", "ana011@example.com", clave}, cuentas)
            Assert.DoesNotContain(id, form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(8).Text))
            form.Close()
        Finally
            Db.Exec("delete from correos where mail = 'ana011@example.com'")
            Db.Exec("delete from accesso_php where usuario = 'ana011'")
        End Try
    End Sub

    ' The permissions screen adds a customer account to the web user, ticks record types and sets the group on close.
    <Fact>
    Public Sub WebPermissionsAddAccountsTypesAndGroup()
        Db.Exec("insert into cliente (cuenta, nombre) values ('t011', 'Cliente t011')")
        Db.Exec("insert into tipos (nombre) values ('t011 ALARMA')")
        Db.Exec("insert into grupos (nombre) values ('t011 grupo')")
        Db.Exec("insert into accesso_php (usuario, clave) values ('ana011', '123')")
        Dim id As String = Db.Scalar("select id from accesso_php where usuario = 'ana011'")
        Try
            Dim form As tryicon.frm_acceso_web = tryicon.My.MyProject.Forms.frm_acceso_web
            form.cargar_web(id, "ana011")
            form.Show()
            form.TextBox1.Text = "t011"
            Llama(form, "Button1_Click", form, EventArgs.Empty)
            Assert.Equal("Cliente t011", Db.Scalar("select nom_cuenta from web_conf where id_usr = '" & id & "' and cuenta_mst = 't011'"))
            Dim cuenta As ListViewItem = form.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "t011")
            cuenta.Focused = True
            cuenta.Selected = True
            Dim tipo As ListViewItem = form.ListView2.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "t011 ALARMA")
            Dim marcado As String = "select count(*) from web_tipo where id_usr = '" & id & "' and cuenta_mst = 't011' and tipo = 't011 ALARMA'"
            tipo.Checked = True
            Assert.Equal("1", Db.Scalar(marcado))
            tipo.Checked = False
            Assert.Equal("0", Db.Scalar(marcado))
            form.ComboBox1.SelectedItem = "t011 grupo"
            form.Close()
            Assert.Equal("t011 grupo", Db.Scalar("select grupo from accesso_php where id = " & id))
        Finally
            Db.Exec("delete from web_tipo where cuenta_mst = 't011'")
            Db.Exec("delete from web_conf where cuenta_mst = 't011'")
            Db.Exec("delete from accesso_php where usuario = 'ana011'")
            Db.Exec("delete from grupos where nombre = 't011 grupo'")
            Db.Exec("delete from tipos where nombre = 't011 ALARMA'")
            Db.Exec("delete from cliente where cuenta = 't011'")
        End Try
    End Sub

    <Fact>
    Public Sub SkyPatrolAccountTableListsTheTags()
        Db.Exec("insert into tag_gprs (tag, cuenta_mst, nombre, num_part) values ('t011-sky', '0011', 'Camion t011', '001')")
        Try
            Menu("AccTable_receiber_gps_sky_click")
            Dim form As tryicon.Frm_accTable = tryicon.My.MyProject.Forms.Frm_accTable
            Assert.Equal({"t011-sky", "0011", "Camion t011", "001"}, Fila(form.ListView1, 0, "t011-sky"))
            form.Close()
        Finally
            Db.Exec("delete from tag_gprs where tag = 't011-sky'")
        End Try
    End Sub
End Class
