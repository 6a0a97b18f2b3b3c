Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, behind its licence check (Mono has no WMI, so the check never passes here): the tests run what
' frmpass_Load does after the check (base_dat) and drive the login and the monitor through their own handlers.
' Everything runs on one thread with a message loop, where the program's default form instances live; the
' message boxes the program shows are answered as an operator would.
Public Class TellatraTests
    Implements IDisposable
    ' What frmpass_Load runs after the licence check, once; and the operator the tests log in with.
    Public Sub New()
        Db.Exec("delete from operador where indice = 913")
        Db.Exec("insert into operador (indice, nombre, pasword, a, b, c, d, e, f, g, h) values (913, 'T13 OPERADOR', 'CLAVE13', 'False', 'True', 'True', 'True', 'True', 'True', 'True', 'False')")
        Prepara()
        ' The event screen frm_events, shown modally when an event is taken, is closed.
        Cierra.Clear()
        Cierra.Add("frm_events")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Exec("delete from operador where indice = 913")
        If Db.Scalar("select count(*) from information_schema.tables where table_schema = 'hst_Tellatra' and table_name = 't_0000historia'") = "1" Then
            Db.Exec("delete from t_0000historia where descripcion = 'T13 OPERADOR - 913'", "hst_Tellatra")
        End If
    End Sub

    Private Shared Sub EnMonitor()
        If Not Lee(Function() Monitor.Visible AndAlso Monitor.Label4.Text = "913") Then Entra("913", "CLAVE13")
    End Sub

    Private Shared Function Evento(cuenta As String, tipo As String, prioridad As String, Optional codigo As String = "E130", Optional id_pop_up As String = "") As String
        Db.Exec("insert into temporales (fecha, hora, cuenta_mst, nom_cuenta, particion, num_part, tipo, prioridad, codigo, descripcion, color, receptor, linea, id_pop_up) values ('18/12/2025', '10:00:00', '" & cuenta & "', 'CLIENTE " & cuenta & "', 'OFICINA', '001', '" & tipo & "', '" & prioridad & "', '" & codigo & "', 'EVENTO (3)', '0', '1', '1', '" & id_pop_up & "')")
        Return Db.Scalar("select max(indice) from temporales where cuenta_mst = '" & cuenta & "'")
    End Function

    ' The types of the events of accounts T13A to T13C in the monitor's list.
    Private Shared Function Listados() As String()
        Return Lee(Function() Monitor.ListView1.Items.Cast(Of ListViewItem).Where(Function(i) {"T13A", "T13B", "T13C"}.Contains(i.SubItems(2).Text)).Select(Function(i) i.SubItems(7).Text).OrderBy(Function(s) s).ToArray())
    End Function

    <Fact>
    Public Sub BaseDatCreatesTheSchemasTablesAndFirstOperator()
        Db.Exec("drop table if exists operador_t13")
        Db.Exec("create table operador_t13 as select * from operador")
        Db.Exec("delete from operador")
        Db.Exec("drop database if exists whatsapp_db")
        Db.Exec("drop table if exists pizarra_hst.regis_piz")
        Db.Exec("alter table cliente drop column if exists ruc")
        Try
            En(Sub()
                   Tellatra.Module1.server_rst.Close()
                   Llama(Tellatra.My.MyProject.Forms.frmpass, "base_dat")
               End Sub)
            Assert.Equal("MASTER 123456 True", Db.Scalar("select concat(nombre, ' ', pasword, ' ', a) from operador where indice = 1"))
            Assert.Equal("1", Db.Scalar("select count(*) from operador"))
            Assert.Equal("2", Db.Scalar("select count(*) from information_schema.tables where (table_schema = 'whatsapp_db' and table_name = 'ws_registers') or (table_schema = 'pizarra_hst' and table_name = 'regis_piz')"))
            Assert.Equal("1", Db.Scalar("select count(*) from information_schema.columns where table_schema = 'tellatra' and table_name = 'cliente' and column_name = 'ruc'"))
        Finally
            Db.Exec("alter table cliente add column if not exists ruc varchar(10) null")
            Db.Exec("delete from operador")
            Db.Exec("insert into operador select * from operador_t13")
            Db.Exec("drop table operador_t13")
        End Try
    End Sub

    ' A new database's receiver maintenance codes (table 40), in either language, each stand once.
    <Fact>
    Public Sub MaintenanceCodesOfANewDatabaseAreUnique()
        Db.Exec("drop database if exists t13_codigos")
        Db.Exec("create database t13_codigos")
        Db.Exec("create table t13_codigos.tabla like tabla")
        Try
            En(Sub()
                   Dim cn As ADODB.Connection = Db.Open("t13_codigos")
                   Llama(Tellatra.My.MyProject.Forms.frmpass, "insert_codigos_man", cn)
                   Llama(Tellatra.My.MyProject.Forms.frmpass, "insert_codigos_man_eng", cn)
                   cn.Close()
               End Sub)
            Assert.Equal("0", Db.Scalar("select count(*) from (select codigo from tabla group by nombre, codigo having count(*) > 1) d", "t13_codigos"))
        Finally
            Db.Exec("drop database t13_codigos")
        End Try
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPasswordAndAppliesTheOperatorsRights()
        En(Sub() If Monitor.Visible Then Monitor.Hide())
        Tellatra.Module1.operador_trn = ""
        Entra("913", "OTRA")
        Assert.False(Lee(Function() Monitor.Visible))
        Assert.Equal("", Tellatra.Module1.operador_trn)

        Entra("913", "CLAVE13")
        Assert.True(Lee(Function() Monitor.Visible))
        Assert.Equal("T13 OPERADOR", Tellatra.Module1.operador_trn)
        Assert.Equal({"T13 OPERADOR", "913"}, Lee(Function() {Monitor.Label3.Text, Monitor.Label4.Text}))
        ' Rights a (Configuración) and h (Desactivar Cuentas) are False, d (Administrador de Clientes) True.
        Assert.Equal({False, True, False}, Lee(Function() {Monitor.ConfiguraciónToolStripMenuItem.Enabled, Monitor.AdministradorDeClientesToolStripMenuItem.Enabled, Monitor.DesactivarCuentasToolStripMenuItem.Enabled}))
        ' in_opr writes the start of the operator into the history of account 0000.
        Assert.NotEqual("0", Db.Scalar("select count(*) from t_0000historia where codigo = 'INOP' and descripcion = 'T13 OPERADOR - 913'", "hst_Tellatra"))
    End Sub

    <Fact>
    Public Sub MonitorListsFiltersOmitsAndDropsPendingEvents()
        EnMonitor()
        Db.Exec("delete from tipos where nombre like 'T13%'")
        Db.Exec("insert into tipos (nombre) values ('T13 ALARMA'), ('T13 APERTURA'), ('T13 FALLA')")
        Dim alarma As String = Evento("T13A", "T13 ALARMA", "1")
        Dim apertura As String = Evento("T13B", "T13 APERTURA", "5")
        ' The opening's indice is also the start of the listed alarm's account name: the opening is still listed.
        Dim indice As String = CStr(CLng(apertura) + 1000)
        Db.Exec("update temporales set indice = " & indice & " where indice = " & apertura)
        Db.Exec("update temporales set nom_cuenta = '" & indice & " CLIENTE' where indice = " & alarma)
        Dim falla As String = Evento("T13C", "T13 FALLA", "3")
        Try
            ' One pass of the list thread (agr_lv1 runs it every 2 s).
            En(Sub() Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1))
            Assert.Equal({"T13 ALARMA", "T13 APERTURA", "T13 FALLA"}, Listados())
            En(Sub() Llama(Monitor, "Timer3_Tick", Monitor, EventArgs.Empty))
            Assert.Equal(Db.Scalar("select count(*) from temporales"), Lee(Function() Monitor.Label10.Text))

            ' Filter: the type chosen in the filter panel.
            En(Sub()
                   Llama(Monitor, "Button4_Click", Monitor, EventArgs.Empty)
                   Monitor.ComboBox1.SelectedItem = "T13 ALARMA"
                   Llama(Monitor, "Button5_Click", Monitor, EventArgs.Empty)
                   Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1)
               End Sub)
            Assert.Equal({"T13 ALARMA"}, Listados())

            ' Omit: the type picked in the omit panel.
            En(Sub()
                   Llama(Monitor, "Button8_Click", Monitor, EventArgs.Empty)
                   Dim item = Monitor.ListView2.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T13 APERTURA")
                   Monitor.ListView2.FocusedItem = item
                   item.Selected = True
                   Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1)
               End Sub)
            Assert.Equal({"T13 ALARMA", "T13 FALLA"}, Listados())

            ' An event gone from temporales leaves the list (elim_lv1's pass).
            Db.Exec("delete from temporales where indice = " & falla)
            En(Sub() Tellatra.delegates_elimina_lv.elimina_lv.apendtext(Monitor, Monitor.ListView1))
            Assert.Equal({"T13 ALARMA"}, Listados())
        Finally
            En(Sub() Llama(Monitor, "Button8_Click", Monitor, EventArgs.Empty))
            Db.Exec("delete from temporales where cuenta_mst like 'T13%'")
            Db.Exec("delete from tipos where nombre like 'T13%'")
        End Try
    End Sub

    <Fact>
    Public Sub TakingAnEventBacksItUpOpensItAndDispatchesItsRepeats()
        EnMonitor()
        ' Another account's event, listed first, whose account name is the repeat's indice: it stays listed.
        Dim otro As String = Evento("T13G", "T13 ROBO", "1")
        Dim repeticion As String = CStr(CLng(otro) + 1000)
        Db.Exec("update temporales set nom_cuenta = '" & repeticion & " CLIENTE' where indice = " & otro)
        En(Sub() Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1))
        Dim indice As String = Evento("T13D", "T13 ROBO", "1", "E131")
        Dim repetido As String = Evento("T13D", "T13 ROBO", "1", "E131")
        Db.Exec("update temporales set indice = " & repeticion & " where indice = " & repetido)
        Try
            En(Sub()
                   Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1)
                   Monitor.ListView1.FocusedItem = Monitor.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(9).Text = indice)
                   Llama(Monitor, "ListView1_DoubleClick", Monitor.ListView1, EventArgs.Empty)
               End Sub)
            Assert.Equal("T13D", Lee(Function() Tellatra.My.MyProject.Forms.frm_events.Label2.Text))
            Assert.Equal("True", Db.Scalar("select reg_estacion from temporales_bkp where indice = " & indice))
            Assert.Equal("0", Db.Scalar("select count(*) from temporales where cuenta_mst = 'T13D'"))
            ' The repeat went to the account's history as dispatched by the system.
            Assert.Equal("1", Db.Scalar("select count(*) from t_T13Dhistoria where codigo = 'E131' and comentario like '%Despacho Autom_tico del Sistema por Atenci_n de Eventos'", "hst_Tellatra"))
            Assert.Empty(Lee(Function() Monitor.ListView1.Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(2).Text = "T13D").ToArray()))
            Assert.Equal({otro}, Lee(Function() Monitor.ListView1.Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(2).Text = "T13G").Select(Function(i) i.SubItems(9).Text).ToArray()))
        Finally
            Db.Exec("delete from temporales where cuenta_mst in ('T13D', 'T13G')")
            Db.Exec("delete from temporales_bkp where cuenta_mst = 'T13D'")
            Db.Exec("drop table if exists t_T13Dhistoria", "hst_Tellatra")
        End Try
    End Sub

    <Fact>
    Public Sub ChangeOfOperatorLogsItAndReturnsToTheLogin()
        EnMonitor()
        En(Sub() Llama(Monitor, "CambioDeOperadorToolStripMenuItem_Click", Monitor, EventArgs.Empty))
        Assert.False(Lee(Function() Monitor.Visible))
        Assert.True(Lee(Function() Tellatra.My.MyProject.Forms.frmpass.Visible))
        Assert.Equal(1, Tellatra.Module1.bt_cancel)
        Assert.NotEqual("0", Db.Scalar("select count(*) from t_0000historia where codigo = 'CIOP' and tipo = 'CAMBIO DE OPERADOR' and descripcion = 'T13 OPERADOR - 913'", "hst_Tellatra"))
        Entra("913", "CLAVE13")
        Assert.True(Lee(Function() Monitor.Visible))
    End Sub

    <Fact>
    Public Sub MinuteTickShowsTheDemoTitleAndSendsTheHeartbeat()
        EnMonitor()
        Dim inicio As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        Try
            Db.WithTableSaved("registro", Sub()
                                              Db.Exec("insert into registro (serie, estado, tiempo) values (null, 'True', '12')")
                                              En(Sub() Llama(Monitor, "Timer4_Tick", Monitor, EventArgs.Empty))
                                              Assert.EndsWith(" - Le quedan 12 días en modo DEMO", Lee(Function() Monitor.Text))
                                              Assert.Equal("@ 4 S1 False", Db.Scalar("select concat(trama, ' ', tipo, ' ', canal, ' ', replica) from receiber_serial where id > " & inicio & " and canal = 'S1'"))
                                          End Sub)
        Finally
            Db.Exec("delete from receiber_serial where id > " & inicio & " and canal = 'S1'")
        End Try
    End Sub

    <Fact>
    Public Sub StationLampsFollowTheStationsTable()
        EnMonitor()
        Db.Exec("delete from estaciones where numero = '7'")
        Db.Exec("insert into estaciones (numero) values ('7')")
        Try
            En(Sub() Llama(Monitor, "Timer2_Tick", Monitor, EventArgs.Empty))
            Assert.Equal("Green", Lee(Function() CObj(Monitor.Label18).BackColor.Name))
            Db.Exec("delete from estaciones where numero = '7'")
            En(Sub() Llama(Monitor, "Timer2_Tick", Monitor, EventArgs.Empty))
            Assert.Equal("Red", Lee(Function() CObj(Monitor.Label18).BackColor.Name))
        Finally
            Db.Exec("delete from estaciones where numero = '7'")
        End Try
    End Sub

    <Fact>
    Public Sub CameraPopUpOpensForItsEventAndOrphanRequestsAreDropped()
        EnMonitor()
        Evento("T13E", "T13 ROBO", "2", "E130", "913")
        Evento("T13G", "T13 ROBO", "2", "E130", "915")
        Db.Exec("delete from pop_up_cam where id in (913, 914, 915)")
        Db.Exec("insert into pop_up_cam (id, cuenta_mst, direccion_ip, chrome, vlc_player, usuario, password, grabador, area, zona) values (913, 'T13E', 'rtsp://127.0.0.1/cam', 'False', 'True', '', '', 'True', 'PATIO', ''), (914, 'T13F', 'rtsp://127.0.0.1/cam', 'False', 'True', '', '', 'True', 'PATIO', ''), (915, 'T13G', 'http://127.0.0.1:8081/', 'True', 'False', '', '', 'True', 'PATIO', '')")
        Try
            ' The pop-up thread Frmmon_Load starts; it works while the Cámaras box is ticked.
            En(Sub()
                   Dim m As Tellatra.Frmmon = Monitor
                   m.CheckBox2.Checked = True
                   Dim hilo As New Thread(Sub() Llama(m, "abrir_popup")) With {.IsBackground = True}
                   hilo.SetApartmentState(ApartmentState.STA)
                   hilo.Start()
               End Sub)
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from pop_up_cam where id = 914") = "0", 20))
            Dim indice_vt As String = Db.Scalar("select indice_vt from vt_pop_up where id_pop_up_vt = '913'")
            Assert.NotNull(indice_vt)
            Assert.True(Db.WaitFor(Function() Lee(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.Name = indice_vt & "_pop_up_frm" AndAlso f.Visible AndAlso Not f.InvokeRequired)), 10))
            ' A camera marked for Chrome opens in the browser window.
            Assert.True(Db.WaitFor(Function() Lee(Function() Application.OpenForms.OfType(Of Tellatra.Frm_web1).Any(Function(f) f.Name = Db.Scalar("select indice_vt from vt_pop_up where id_pop_up_vt = '915'") & "_pop_up_frm")), 10))
        Finally
            En(Sub()
                   Monitor.CheckBox2.Checked = False
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Name.EndsWith("_pop_up_frm")).ToList()
                       f.Close()
                   Next
               End Sub)
            Db.Exec("delete from vt_pop_up where id_pop_up_vt in ('913', '914', '915')")
            Db.Exec("delete from pop_up_cam where id in (913, 914, 915)")
            Db.Exec("delete from temporales where cuenta_mst in ('T13E', 'T13G')")
        End Try
    End Sub
    ' The settings dialog writes the server row back into the settings file (the Jet stand-in) through server_rst.
    <Fact>
    Public Sub SettingsDialogWritesTheServerRowBack()
        Dim jet As New ADODB.Connection
        jet.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll;Jet OLEDB:Database Password=x")
        Try
            En(Sub()
                   Dim dialogo = Tellatra.My.MyProject.Forms.Frm_server
                   dialogo.Show()
                   dialogo.ComboBox1.Text = "English"
                   Llama(dialogo, "SalirToolStripMenuItem_Click", dialogo, EventArgs.Empty)
               End Sub)
            Assert.Equal("English|127.0.0.1", jet.Execute("select lenguaje || '|' || campo_srv from serv_com").Fields(0).Value.ToString)
        Finally
            jet.Execute("update serv_com set lenguaje = 'Español'")
            jet.Close()
        End Try
    End Sub

    ' The monitor's minute loop (sms_msj) starts the GPS map program (004) from %ProgramData%\tellatra while gps_reg
    ' has rows; its next pass finds the copy running and starts none. Closing the monitor (cerrar_app) ends it.
    <Fact>
    Public Sub MinuteLoopStartsTheMapProgramOnceAndClosingEndsIt()
        EnMonitor()
        Dim exe As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "tellatra", "Rastreador_GPS_Gmap_Tellatra.exe")
        ' The map programs running, found by the .exe their command line runs (Mono runs each as mono-sgen).
        Dim mapas As Func(Of Process()) = Function() Process.GetProcesses().Where(Function(p)
                                                                                       Try
                                                                                           Return IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0)).ElementAtOrDefault(1) = exe
                                                                                       Catch ex As Exception
                                                                                           Return False
                                                                                       End Try
                                                                                   End Function).ToArray()
        Db.Exec("insert into gps_reg (cuenta_mst, fecha) values ('T24', '18/12/2025')")
        Dim m As Tellatra.Frmmon = Lee(Function() Monitor)
        Dim lazo As New Thread(Sub()
                                   Try
                                       Llama(m, "sms_msj")
                                   Catch ex As TargetInvocationException
                                   End Try
                               End Sub) With {.IsBackground = True}
        Try
            lazo.Start()
            Assert.True(Db.WaitFor(Function() mapas().Length = 1, 30))
            ' Each pass, after the map's start, deletes the rep_usr rows of other days: a row put in after the
            ' first pass goes when the second has run.
            Thread.Sleep(5000)
            Db.Exec("insert into rep_usr (cliente, fecha) values ('T24', '01/01/2000')")
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from rep_usr where cliente = 'T24'") = "0", 90))
            Thread.Sleep(5000)
            Assert.Equal(1, mapas().Length)
            Db.Exec("delete from gps_reg where cuenta_mst = 'T24'")
            Llama(m, "cerrar_app", "Rastreador_GPS_Gmap_Tellatra")
            Assert.True(Db.WaitFor(Function() mapas().Length = 0, 10))
        Finally
            ' The loop never returns: its minute wait is interrupted, then its error path's, before it starts another
            ' loop (no abort: Mono fails the process when one lands inside an ODBC call).
            For i As Integer = 1 To 20
                If Not lazo.IsAlive Then Exit For
                lazo.Interrupt()
                lazo.Join(500)
            Next
            For Each p In mapas()
                p.Kill()
            Next
            Db.Exec("delete from gps_reg where cuenta_mst = 'T24'")
            Db.Exec("delete from rep_usr where cliente = 'T24'")
        End Try
    End Sub
End Class
