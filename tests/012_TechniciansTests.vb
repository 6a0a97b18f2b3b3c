Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, the technicians' board, the maintenance audits, systems and devices and the status boards,
' behind the licence check (as in AttendTests: what frmpass_Load runs after the check, a login, then each
' screen opened through the monitor's own menu handler and worked through its own handlers).
Public Class TechniciansTests
    Implements IDisposable

    Private Const Cliente As String = "CLIENTE T19T - T19T"

    Public Sub New()
        Db.Exec("delete from operador where indice = 919")
        Db.Exec("insert into operador (indice, nombre, pasword, a) values (919, 'T19T OPERADOR', 'CLAVE19', 'True')")
        Limpia()
        Db.Exec("insert into cliente (cuenta, nombre, direccion, ciudad, num_id, maps_google, estacion) values ('T19T', 'CLIENTE T19T', 'AV T19T 1', 'QUITO', '1719000019', '-0.18,-78.48', '0')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion) values ('T19T', '001', 'CLIENTE T19T', 'OFICINA'), ('T19T', '002', 'CLIENTE T19T', 'BODEGA')")
        Prepara()
        Cierra.Clear()
        If Not Lee(Function() Monitor.Visible) Then Entra("919", "CLAVE19")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        En(Sub()
               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso {"Frm_mantenimiento_list", "Frm_state"}.Contains(x.GetType().Name)).ToList()
                   f.Close()
               Next
           End Sub)
        Limpia()
        Db.Exec("delete from operador where indice = 919")
    End Sub

    Private Shared Sub Limpia()
        For Each tabla In {"cliente where cuenta", "particiones where cuenta_mst", "zonas where cuenta_mst", "apertura where cuenta_mst", "hist_cuentas where cuenta_mst", "correos where cuenta", "whats_msj where cuenta"}
            Db.Exec("delete from " & tabla & " = 'T19T'")
        Next
        Db.Exec("delete from pizarra where cliente = '" & Cliente & "'")
        Db.Exec("delete from tecnicos where nombre like 'T19T%'")
        Db.Exec("delete from regis_piz where cliente = '" & Cliente & "'", "pizarra_hst")
        Db.Exec("delete from registros where cuenta = 'T19T'", "mantenimiento")
        Db.Exec("delete from zonas where cuenta_mst = 'T19T'", "mantenimiento")
        Db.Exec("delete from log_opr where cuenta_mst = 'T19T'", "mantenimiento")
        Db.Exec("delete from dispositivos where id_sistema in (select id from sistemas where cuenta_mst = 'T19T')", "reg_equipos")
        Db.Exec("delete from sistemas where cuenta_mst = 'T19T'", "reg_equipos")
        If Db.Scalar("select count(*) from information_schema.tables where table_schema = 'aud_tellatra' and table_name = 'historia'") = "1" Then
            Db.Exec("delete from historia where cuenta_mst = 'T19T' or descripcion like '%T19T%'", "aud_tellatra")
        End If
    End Sub

    Private Shared Sub Tecnico(f As Tellatra.Frm_averia)
        ' The board's Technicians menu opens Frm_tecnicos; the technician saved there is offered on close.
        Modal(Of Tellatra.Frm_tecnicos)(Sub() Llama(f, "ToolStripMenuItem1_Click", f, EventArgs.Empty),
                                       Sub(t)
                                           t.TextBox1.Text = "T19T TECNICO"
                                           t.TextBox2.Text = "0990000019"
                                           t.TextBox3.Text = "t19t@example.com"
                                           t.TextBox4.Text = "T19T EMPRESA"
                                           t.TextBox5.Text = "19019"
                                           t.TextBox6.Text = "593990000019"
                                           Llama(t, "Button1_Click", t, EventArgs.Empty)
                                       End Sub)
    End Sub

    <Fact>
    Public Sub BoardSavesATaskAndQueuesTheNoticesForItsTechnician()
        Modal(Of Tellatra.Frm_averia)(Monitor, "PizarraDigitalToolStripMenuItem_Click",
                                      Sub(f)
                                          Tecnico(f)
                                          Dim id = Db.Scalar("select id from tecnicos where nombre = 'T19T TECNICO'")
                                          f.ComboBox1.SelectedItem = Cliente
                                          f.ComboBox2.SelectedItem = "T19T TECNICO - " & id
                                          f.TextBox1.Text = "ALARMA SIN COMUNICACION"
                                          ' F7 runs the spell check (Word) over the text and puts it back.
                                          Dim antes = Avisos
                                          Llama(f, "TextBox1_KeyDown", f.TextBox1, New KeyEventArgs(Keys.F7))
                                          Assert.Equal("ALARMA SIN COMUNICACION", f.TextBox1.Text)
                                          Assert.Equal(antes, Avisos)
                                          Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                          Assert.Contains(f.ListView1.Items.Cast(Of ListViewItem), Function(i) i.SubItems(3).Text = Cliente)
                                      End Sub)
        Assert.Equal("1", Db.Scalar("select count(*) from pizarra p, tecnicos t where p.cliente = '" & Cliente & "' and p.novedad = 'ALARMA SIN COMUNICACION' and p.tecnico = concat(t.nombre, ' - ', t.id)"))
        Assert.Equal("t19t@example.com https://www.google.com/maps?q=-0.18%2C-78.48 ALARMA SIN COMUNICACION", Db.Scalar("select concat(mail, ' ', url, ' ', descripcion) from correos where cuenta = 'T19T'"))
        Assert.Equal("Telegram 19019,Whatsapp 593990000019", Db.Scalar("select group_concat(concat(service, ' ', num_sms1) order by service) from whats_msj where cuenta = 'T19T'"))
    End Sub

    <Fact>
    Public Sub BoardRefusesATaskWithoutClient()
        Dim antes = Avisos
        Modal(Of Tellatra.Frm_averia)(Monitor, "PizarraDigitalToolStripMenuItem_Click",
                                      Sub(f)
                                          f.TextBox1.Text = "T19T SIN CLIENTE"
                                          Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                          f.TextBox1.Text = ""
                                      End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from pizarra where novedad = 'T19T SIN CLIENTE'"))
        Assert.True(Avisos > antes)
    End Sub

    <Fact>
    Public Sub BoardArchivesAReopenedTaskAndTheReportExportsIt()
        Dim archivo = "/tmp/T19T/T19T_averia.xls"
        IO.Directory.CreateDirectory("/tmp/T19T")
        Dim informe As String = ""
        IO.File.Delete(archivo)
        Modal(Of Tellatra.Frm_averia)(Monitor, "PizarraDigitalToolStripMenuItem_Click",
                                      Sub(f)
                                          Tecnico(f)
                                          f.ComboBox1.SelectedItem = Cliente
                                          f.ComboBox2.SelectedIndex = f.ComboBox2.FindStringExact("T19T TECNICO - " & Db.Scalar("select id from tecnicos where nombre = 'T19T TECNICO'"))
                                          f.TextBox1.Text = "CAMBIAR BATERIA"
                                          Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                          ' Double-click reopens the task (its row leaves pizarra); Clear archives it with a comment.
                                          Dim item = f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(3).Text = Cliente)
                                          item.Selected = True
                                          f.ListView1.FocusedItem = item
                                          Llama(f, "ListView1_DoubleClick", f.ListView1, EventArgs.Empty)
                                          Assert.Equal("CAMBIAR BATERIA", f.TextBox1.Text)
                                          Pregunta(Sub() Llama(f, "Button2_Click", f.Button2, EventArgs.Empty), "BATERIA CAMBIADA")
                                          ' The board's report: archived tasks of today for the client, to Excel.
                                          Modal(Of Tellatra.Frm_rep_averia)(Sub() Llama(f, "ReportesToolStripMenuItem_Click", f, EventArgs.Empty),
                                                                           Sub(r)
                                                                               r.ComboBox1.SelectedItem = Cliente
                                                                               r.CheckBox1.Checked = True
                                                                               r.SaveFileDialog1.FileName = archivo
                                                                               ' The operator leaves the save dialog with the file name the screen put in it.
                                                                               Cierra.Add("")
                                                                               Llama(r, "Button1_Click", r.Button1, EventArgs.Empty)
                                                                           End Sub)
                                          ' Without Excel, the same rows go to the reporte_averia report.
                                          Modal(Of Tellatra.Frm_rep_averia)(Sub() Llama(f, "ReportesToolStripMenuItem_Click", f, EventArgs.Empty),
                                                                           Sub(r)
                                                                               r.ComboBox1.SelectedItem = Cliente
                                                                               r.CheckBox1.Checked = False
                                                                               Modal(Of Tellatra.Frm_reportes)(r, "Button1_Click",
                                                                                                               Sub(v)
                                                                                                                   informe = v.CrystalReportViewer1.ReportSource.GetType().Name
                                                                                                                   Dim pagina = v.CrystalReportViewer1.Controls.OfType(Of TabControl)().Single().TabPages("rpt_averia")
                                                                                                                   Dim fila = CType(CType(pagina.Controls(0), DataGridView).DataSource, DataTable).Rows(0)
                                                                                                                   informe &= " " & fila("cuenta_mst").ToString() & " " & fila("comentario").ToString()
                                                                                                               End Sub)
                                                                           End Sub)
                                      End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from pizarra where cliente = '" & Cliente & "'"))
        Assert.Equal("CAMBIAR BATERIA BATERIA CAMBIADA " & Format(Now, "yyyy-MM-dd"), Db.Scalar("select concat(detalle, ' ', comentario, ' ', fecha_r) from regis_piz where cliente = '" & Cliente & "'", "pizarra_hst"))
        Assert.Contains("BATERIA CAMBIADA", IO.File.ReadAllText(archivo))
        Assert.Equal("reporte_averia T19T BATERIA CAMBIADA", informe)
    End Sub

    <Fact>
    Public Sub MaintenanceAuditCopiesTheZonesAndSavesEachCheck()
        Db.Exec("insert into zonas (cuenta_mst, num_part, zona, descripcion) values ('T19T', '001', '001', 'PUERTA PRINCIPAL')")
        En(Sub() Llama(Monitor, "AuditoriaMantenimientosToolStripMenuItem_Click", Monitor, EventArgs.Empty))
        Dim lista = Lee(Function() Tellatra.My.MyProject.Forms.Frm_mantenimiento_list)
        En(Sub() lista.ComboBox2.SelectedItem = Cliente)
        Modal(Of Tellatra.Frm_mantenimiento)(lista, "Button1_Click",
                                             Sub(f)
                                                 f.ComboBox4.SelectedIndex = f.ComboBox4.FindStringExact("OFICINA - 001")
                                                 f.CheckBox3.Checked = True
                                                 Dim zona = f.ListView2.Items(0)
                                                 Assert.Equal("PUERTA PRINCIPAL", zona.SubItems(1).Text)
                                                 ' Selecting the zone reads its checks (the zone selected, not yet focused), without a message.
                                                 Dim antes = Avisos
                                                 zona.Selected = True
                                                 f.ListView2.FocusedItem = zona
                                                 f.CheckBox1.Checked = True
                                                 Assert.Equal(antes, Avisos)
                                                 ' (Another test class may have emptied operador for a moment meanwhile: the list is read again.)
                                                 Db.Exec("insert into operador (indice, nombre) select 919, 'T19T OPERADOR' from dual where not exists (select 1 from operador where indice = 919)")
                                                 If f.ComboBox3.FindStringExact("T19T OPERADOR") < 0 Then f.actualiza_cb3()
                                                 f.ComboBox3.SelectedItem = "T19T OPERADOR"
                                                 Pregunta(Sub() Llama(f, "Button1_Click", f.Button1, EventArgs.Empty), "Yes")
                                             End Sub)
        Assert.Equal("CLIENTE T19T True", Db.Scalar("select concat(nombre, ' ', falla_ac_r) from registros where cuenta = 'T19T'", "mantenimiento"))
        Assert.Equal("001 True", Db.Scalar("select concat(zona, ' ', prueba_r) from zonas where cuenta_mst = 'T19T'", "mantenimiento"))
        Dim hora = Db.Scalar("select hora from log_opr where cuenta_mst = 'T19T' and operador = 'T19T OPERADOR'", "mantenimiento")
        Assert.Matches("^\d\d:\d\d:\d\d$", hora)
        ' The list deletes the audit once the operator confirms.
        En(Sub()
               Dim item = lista.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T19T")
               item.Selected = True
               lista.ListView1.FocusedItem = item
               Pregunta(Sub() Llama(lista, "Button2_Click", lista.Button2, EventArgs.Empty), "Yes")
           End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from registros where cuenta = 'T19T'", "mantenimiento"))
    End Sub

    <Fact>
    Public Sub SystemAndItsDeviceAreListedByAccount()
        Modal(Of Tellatra.frm_equipos)(Monitor, "RegistroEquiposToolStripMenuItem_Click",
                                       Sub(eq)
                                           eq.ComboBox2.SelectedItem = Cliente
                                           Modal(Of Tellatra.Frm_system)(eq, "Button1_Click",
                                                                         Sub(sy)
                                                                             sy.TextBox1.Text = "T19T CENTRAL"
                                                                             Llama(sy, "Button1_Click", sy.Button1, EventArgs.Empty)
                                                                             Dim item = sy.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T19T CENTRAL")
                                                                             item.Selected = True
                                                                             sy.ListView1.FocusedItem = item
                                                                             Modal(Of Tellatra.frm_device)(Sub() Llama(sy, "ContextMenuStrip1_ItemClicked", sy.ContextMenuStrip1, New ToolStripItemClickedEventArgs(New ToolStripMenuItem("Dispositivos"))),
                                                                                                          Sub(dv)
                                                                                                              dv.TextBox1.Text = "T19T CAMARA"
                                                                                                              dv.TextBox2.Text = "HIK"
                                                                                                              dv.TextBox6.Text = "192.168.19.19"
                                                                                                              Llama(dv, "Button1_Click", dv.Button1, EventArgs.Empty)
                                                                                                          End Sub)
                                                                         End Sub)
                                           eq.ComboBox1.SelectedIndex = eq.ComboBox1.FindString("T19T CENTRAL(")
                                           Assert.Equal("T19T CAMARA HIK 192.168.19.19", String.Join(" ", eq.ListView1.Items(0).Text, eq.ListView1.Items(0).SubItems(1).Text, eq.ListView1.Items(0).SubItems(5).Text))
                                       End Sub)
        Assert.Equal("T19T CENTRAL CLIENTE T19T", Db.Scalar("select concat(equipo, ' ', nom_cuenta) from sistemas where cuenta_mst = 'T19T'", "reg_equipos"))
    End Sub

    <Fact>
    Public Sub StatusBoardsListOpenPartitionsAndLastEvents()
        Db.Exec("insert into apertura (cuenta_mst, num_part, apertura, nom_cuenta, particion) values ('T19T', '001', '1', 'CLIENTE T19T', 'OFICINA')")
        Db.Exec("insert into hist_cuentas (cuenta_mst, nom_cuenta, particion, num_part, fecha, hora, codigo, tipo, descripcion) values ('T19T', 'CLIENTE T19T', 'OFICINA', '001', '" & Format(Now, "dd/MM/yyyy") & "', '10:00:00', 'OP001', 'APERTURA', 'APERTURA T19T')")
        Modal(Of Tellatra.Frm_ctr_aper_cie)(Monitor, "EstadoDeCuentasToolStripMenuItem_Click",
                                            Sub(f)
                                                f.RadioButton1.Checked = True
                                                Assert.Contains(f.ListView1.Items.Cast(Of ListViewItem), Function(i) i.Text = "T19T" AndAlso i.SubItems(2).Text = "001")
                                            End Sub)
        Modal(Of Tellatra.Frm_est_hst)(Monitor, "UltimosHistoricosDeLasCuentasToolStripMenuItem_Click",
                                       Sub(f)
                                           Dim hoy = f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T19T")
                                           Assert.Equal("APERTURA T19T AV T19T 1 QUITO 1719000019", String.Join(" ", Enumerable.Range(8, 4).Select(Function(n) hoy.SubItems(n).Text)))
                                           Assert.Contains(f.ListView2.Items.Cast(Of ListViewItem), Function(i) i.Text = "T19T" AndAlso i.SubItems(3).Text = "002")
                                       End Sub)
        ' The tiles of open partitions: the operator ticks Openings on Frm_state (Button7 of the monitor).
        En(Sub() Llama(Monitor, "Button7_Click", Monitor, EventArgs.Empty))
        Dim estado = Lee(Function() Tellatra.My.MyProject.Forms.Frm_state)
        En(Sub() estado.CheckBox1.Checked = True)
        Assert.True(Lee(Function() estado.ListView1.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = "T19T")))
        Thread.Sleep(1000)
        Try
            Process.Start("import", "-window root -display " & Environment.GetEnvironmentVariable("DISPLAY") & " /tmp/h6_state.png").WaitForExit(20000)
        Catch ex As Exception
        End Try
    End Sub
End Class
