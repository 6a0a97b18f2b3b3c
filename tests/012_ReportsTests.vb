Imports System.Data
Imports System.Windows.Forms
Imports System.Xml.Linq

' 012 Tellatra, the reports, behind the licence check: each report
' screen is opened, filled as the operator fills it and its button pressed; its own code fills the report DataSet
' (reportviewer) and opens Frm_reportes, whose viewer (the Crystal stand-in) shows the DataSet's tables. The tests read
' the report class and the rows the viewer shows, then close the report window.
Public Class ReportsTests
    Implements IDisposable

    Private Class Informe
        Public Reporte As String
        Public ReadOnly Tablas As New Dictionary(Of String, DataTable)
    End Class

    Public Sub New()
        Prepara()
        Cierra.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cierra.Clear()
        Db.Exec("delete from cliente where cuenta like 'T14%'")
        Db.Exec("delete from particiones where cuenta_mst like 'T14%'")
        Db.Exec("delete from zonas where cuenta_mst like 'T14%'")
        Db.Exec("delete from correos_conf where cuenta like 'T14%'")
        Db.Exec("delete from historia where cuenta_mst like 'T14%'", "aud_tellatra")
        Db.Exec("delete from historia where cuenta_mst like 'T14%'", "bit_tellatra")
        Db.Exec("delete from dispositivos where nombre like 'T14%'", "reg_equipos")
        Db.Exec("delete from sistemas where cuenta_mst like 'T14%'", "reg_equipos")
        Db.Exec("delete from registros where cuenta like 'T14%'", "mantenimiento")
        Db.Exec("delete from zonas where cuenta_mst like 'T14%'", "mantenimiento")
        Db.Exec("delete from log_opr where cuenta_mst like 'T14%'", "mantenimiento")
        Db.Exec("delete from registros where cuenta_mst like 'T14%'", "vigilancia")
        Db.Exec("drop table if exists t_T14Hhistoria", "hst_tellatra")
        If Db.Scalar("select count(*) from information_schema.tables where table_schema = 'hst_tellatra' and table_name = 'reporte_hst'") = "1" Then
            Db.Exec("delete from reporte_hst where cuenta_mst like 'T14%'", "hst_tellatra")
        End If
    End Sub

    ' Shows the screen (its Load runs), lets llena fill it, presses boton and reads the report window that opens.
    Private Shared Function Abre(Of T As Form)(forma As Func(Of T), llena As Action(Of T), Optional boton As String = "Button1_Click") As Informe
        Dim informe As New Informe
        Dim pantalla As T = Nothing
        En(Sub()
               pantalla = forma()
               pantalla.Show()
               llena(pantalla)
           End Sub)
        Try
            Modal(Of Tellatra.Frm_reportes)(pantalla, boton, Sub(f)
                                                                 informe.Reporte = f.CrystalReportViewer1.ReportSource.GetType().Name
                                                                 For Each pagina As TabPage In f.CrystalReportViewer1.Controls.OfType(Of TabControl)().Single().TabPages
                                                                     informe.Tablas(pagina.Name) = CType(CType(pagina.Controls(0), DataGridView).DataSource, DataTable)
                                                                 Next
                                                             End Sub)
        Finally
            En(Sub() pantalla.Close())
        End Try
        Return informe
    End Function

    Private Shared Function Filas(tabla As DataTable, columna As String) As List(Of String)
        Return tabla.Rows.Cast(Of DataRow)().Select(Function(r) r(columna).ToString()).ToList()
    End Function

    <Fact>
    Public Sub OperatorLogShowsTheAuditRowsOfTheAccount()
        Db.Exec("insert into historia (fecha, hora, tipo, descripcion, comentario, num_part, cuenta_mst, opr) values (date_format(curdate(), '%Y-%m-%d'), '10:00:00', 'T14 TIPO', 'T14 CAMBIO DE ZONA', '', '001', 'T14L', 'T14 OPR')", "aud_tellatra")
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.Frm_rep_log, Sub(f) f.TextBox1.Text = "T14L")
        Assert.Equal("reporte_log", r.Reporte)
        Assert.Equal({"T14 CAMBIO DE ZONA"}, Filas(r.Tablas("rpt_operador"), "descripcion"))
    End Sub

    <Fact>
    Public Sub EquipmentReportShowsTheDevicesOfTheSystem()
        Db.Exec("insert into cliente (cuenta, nombre) values ('T14E', 'T14 EQUIPOS')")
        Db.Exec("insert into sistemas (cuenta_mst, nom_cuenta, equipo, estacion) values ('T14E', 'T14 EQUIPOS', 'T14 CCTV', '0')", "reg_equipos")
        Dim sistema = Db.Scalar("select id from sistemas where cuenta_mst = 'T14E'", "reg_equipos")
        Db.Exec("insert into dispositivos (id_sistema, nombre, marca, direccion_ip, estado, estacion) values ('" & sistema & "', 'T14 GRABADOR', 'T14 MARCA', '10.0.0.14', 'OK', '0')", "reg_equipos")
        ' frm_equipos, the screen that opens this one, holds the equipment database open while it shows.
        If Tellatra.Module1.dbs_reg_equipos Is Nothing OrElse Tellatra.Module1.dbs_reg_equipos.State = ADODB.ObjectStateEnum.adStateClosed Then Tellatra.Module1.dbs_reg_equipos = Db.Open("reg_equipos")
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.frm_report_eq, Sub(f)
                                                                                 f.ComboBox1.SelectedItem = "T14 EQUIPOS - T14E"
                                                                                 f.ComboBox2.SelectedItem = "T14 CCTV(" & sistema & ")"
                                                                             End Sub)
        Assert.Equal("reporte_equipos", r.Reporte)
        Assert.Equal({"T14 GRABADOR"}, Filas(r.Tablas("rpt_equip"), "nombre"))
        Assert.Equal({"T14 EQUIPOS"}, Filas(r.Tablas("rpt_equip"), "nom_cuenta"))
    End Sub

    <Fact>
    Public Sub MaintenanceReportShowsTheAuditWithItsZonesAndOperatorLog()
        Db.Exec("insert into registros (nombre, cuenta, tecnico, fecha_ini, fecha_fin, observaciones, culminado, estacion) values ('T14 MANT', 'T14M', 'T14 TECNICO', date_format(curdate(), '%Y-%m-%d'), date_format(curdate(), '%Y-%m-%d'), 'T14 OBS', 'True', '0')", "mantenimiento")
        Dim registro = Db.Scalar("select id from registros where cuenta = 'T14M'", "mantenimiento")
        Db.Exec("insert into zonas (zona, cuenta_mst, num_part, descripcion, prueba_r, prueba_v, id_cli) values ('001', 'T14M', '001', 'T14 PUERTA', 'True', 'True', '" & registro & "')", "mantenimiento")
        Db.Exec("insert into log_opr (operador, fecha, hora, cuenta_mst, accion, id_cli) values ('T14 OPR', date_format(curdate(), '%d/%m/%Y'), '10:00:00', 'T14M', 'T14', '" & registro & "')", "mantenimiento")
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.frm_rep_mant, Sub(f) f.CheckBox2.Checked = True)
        Assert.Equal("Mantenimientos_total", r.Reporte)
        Assert.Contains("T14 MANT", Filas(r.Tablas("mantenimientos"), "nombre"))
        Assert.Contains("T14 PUERTA", Filas(r.Tablas("zonas_mant"), "descripcion"))
        Assert.Contains("T14 OPR", Filas(r.Tablas("log_opr_mant"), "operador"))
    End Sub

    <Fact>
    Public Sub GuardReportShowsTheCheckInsOfTheClient()
        Db.Exec("insert into cliente (cuenta, nombre) values ('T14V', 'T14 GUARDIAS')")
        Db.Exec("insert into registros (cliente, cuenta_mst, vigilante, fecha, empresa, turno, puestos, evento, estacion) values ('T14 GUARDIAS', 'T14V', 'T14 VIGILANTE', date_format(now(), '%Y-%m-%d 10:00:00'), 'T14 EMPRESA', 'DIA', 'T14 PUESTO', 'INGRESO', '0'), ('T14 GUARDIAS', 'T14V', 'T14 MEDIANOCHE', date_format(now(), '%Y-%m-%d 00:00:00'), 'T14 EMPRESA', 'NOCHE', 'T14 PUESTO', 'INGRESO', '0')", "vigilancia")
        ' Frm_Vig_Registros, the screen that opens this one, holds the guards database open while it shows.
        If Tellatra.Module1.dbs_vigilancia Is Nothing OrElse Tellatra.Module1.dbs_vigilancia.State = ADODB.ObjectStateEnum.adStateClosed Then Tellatra.Module1.dbs_vigilancia = Db.Open("vigilancia")
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.Frm_rep_vig, Sub(f)
                                                                               f.RadioButton1.Checked = True
                                                                               f.ComboBox1.SelectedItem = "T14 GUARDIAS - T14V"
                                                                           End Sub)
        Assert.Equal("Vig_crt_ing", r.Reporte)
        Assert.Equal({"T14 VIGILANTE", "T14 MEDIANOCHE"}, Filas(r.Tablas("rpt_ctr_vig"), "vigilante"))
    End Sub

    <Fact>
    Public Sub BitacoraReportShowsTheAttendedEventsOfTheDay()
        Db.Exec("insert into historia (fecha, hora, nombre, particion, tipo, codigo, descripcion, comentario, num_part, cuenta_mst, prioridad, estacion, opr) values (date_format(curdate(), '%Y-%m-%d'), '10:00:00', 'T14 BITACORA', 'T14 PART', 'ALARMA', '130', 'T14 ROBO', 'T14 ATENDIDO', '001', 'T14B', '1', '0', 'T14 OPR')", "bit_tellatra")
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.frm_rep_bit, Sub(f) Return)
        Assert.Equal("Reporte_Bitacora", r.Reporte)
        Dim tabla = r.Tablas("rpt_bitacora")
        Dim fila = tabla.Rows.Cast(Of DataRow)().Single(Function(x) x("cuenta_mst").ToString() = "T14B")
        Assert.Equal("T14 ATENDIDO", fila("comentario"))
        Assert.Equal(TimeSpan.FromHours(10), CDate(fila("hora")).TimeOfDay)
    End Sub

    ' frm_opclient's report tab, Button4, one client: with RadioButton1 (its chosen partitions, with phones and zones)
    ' datos_cliente fills rpt_cliente, rpt_part and rpt_zone and shows Reporte_Datos_zonas; with RadioButton6 list_correo
    ' lists its mail contacts (rpt_list_correo). Late bound: frm_opclient is H2's screen.
    <Fact>
    Public Sub AccountReportsOfAClient()
        Db.Exec("insert into cliente (cuenta, nombre, direccion, ciudad) values ('T14C', 'T14 CUENTA', 'T14 CALLE', 'T14 CIUDAD')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion, telefono1) values ('T14C', '001', 'T14 CUENTA', 'T14 OFICINA', '5551414')")
        Db.Exec("insert into zonas (cuenta_mst, num_part, zona, descripcion) values ('T14C', '001', '001', 'T14 PUERTA')")
        Db.Exec("insert into correos_conf (cuenta, mail, referencia) values ('T14C', 't14@example.com', 'T14 GERENTE')")
        Dim informe = Function(radio As String, marcas As String())
                          Return Abre(Of Form)(Function() CType(CallByName(Tellatra.My.MyProject.Forms, "frm_opclient", CallType.Get), Form),
                                               Sub(f)
                                                   Dim busca = Function(nombre As String) As Object
                                                               Return f.Controls.Find(nombre, True).Single()
                                                           End Function
                                                   busca("TabControl1").SelectedTab = busca("TabPage3")
                                                   Llama(f, "TabPage3_Click", f, EventArgs.Empty)
                                                   busca(radio).Checked = True
                                                   For Each marca In marcas
                                                       busca(marca).Checked = True
                                                   Next
                                                   busca("ComboBox2").SelectedItem = "T14 CUENTA - T14C"
                                                   busca("ListView2").Items(0).Selected = True
                                               End Sub, "Button4_Click")
                      End Function
        Dim r = informe("RadioButton1", {"RadioButton11", "CheckBox1", "CheckBox3"})
        Assert.Equal("Reporte_Datos_zonas", r.Reporte)
        Assert.Equal({"T14 CALLE"}, Filas(r.Tablas("rpt_cliente"), "direccion"))
        Assert.Equal({"5551414"}, Filas(r.Tablas("rpt_part"), "telefono1"))
        Assert.Equal({"T14 PUERTA"}, Filas(r.Tablas("rpt_zone"), "descripcion"))
        r = informe("RadioButton6", {})
        Assert.Equal("listado_correo", r.Reporte)
        Assert.Equal({"t14@example.com"}, Filas(r.Tablas("rpt_list_correo"), "correo"))
    End Sub

    ' frm_repf (Monitoreo de Alarmas): Button1 copies the account's history in the range into hst_tellatra.reporte_hst
    ' and shows it; Button2 counts the events by type.
    <Fact>
    Public Sub HistoryAndStatisticsReportsOfAPartition()
        Db.Exec("insert into cliente (cuenta, nombre, cent_cost) values ('T14H', 'T14 HISTORIA', 'T14 CC')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion) values ('T14H', '001', 'T14 HISTORIA', 'T14 OFICINA')")
        Db.Exec("drop table if exists t_T14Hhistoria", "hst_tellatra")
        Db.Exec("CREATE TABLE t_T14Hhistoria (fecha VARCHAR(255) NULL, hora TIME NULL, fecha_d VARCHAR(255) NULL, hora_d TIME NULL, hora_apertura1 VARCHAR(25) NULL, hora_apertura2 VARCHAR(25) NULL, hora_cierre1 VARCHAR(25) NULL, hora_cierre2 VARCHAR(25) NULL, nombre VARCHAR(255) NULL, particion VARCHAR(255) NULL, tipo VARCHAR(255) NULL, codigo VARCHAR(255) NULL, descripcion VARCHAR(1000) NULL, comentario text NULL, num_part VARCHAR(255) NULL, cuenta_mst VARCHAR(255) NULL, prioridad VARCHAR(255) NULL, opr VARCHAR(255) NULL, id serial)", "hst_tellatra")
        For Each evento In {"'09:00:00', 'ALARMA', 'T14 ROBO'", "'09:30:00', 'ALARMA', 'T14 ROBO ZONA 2'", "'11:00:00', 'APERTURA', 'T14 APERTURA'"}
            Db.Exec("insert into t_T14Hhistoria (fecha, hora, tipo, descripcion, fecha_d, hora_d, nombre, particion, codigo, num_part, cuenta_mst, prioridad, opr) select date_format(curdate(), '%Y-%m-%d'), " & evento & ", date_format(curdate(), '%Y-%m-%d'), '12:00:00', 'T14 HISTORIA', 'T14 OFICINA', '130', '001', 'T14H', '1', 'T14 OPR'", "hst_tellatra")
        Next
        Dim elige = Sub(f As Tellatra.frm_repf)
                        f.ComboBox2.SelectedItem = "T14 HISTORIA - T14H"
                        f.ListBox1.SelectedIndex = 0
                    End Sub
        Dim r = Abre(Function() Tellatra.My.MyProject.Forms.frm_repf, elige)
        Assert.Equal("Historicos", r.Reporte)
        Assert.Equal({"T14 APERTURA", "T14 ROBO ZONA 2", "T14 ROBO"}, Filas(r.Tablas("rpt_historia"), "descripcion"))
        r = Abre(Function() Tellatra.My.MyProject.Forms.frm_repf, elige, "Button2_Click")
        Assert.Equal("estadistica", r.Reporte)
        Dim cuenta = r.Tablas("rpt_estadistica").Rows.Cast(Of DataRow)().ToDictionary(Function(x) x("tipo").ToString(), Function(x) x("numero").ToString().Trim())
        Assert.Equal("2", cuenta("ALARMA"))
        Assert.Equal("1", cuenta("APERTURA"))
    End Sub

    ' The bitácora to an .xls file (Module3.reporte_excel, SpreadsheetML): a header row with the column names, then one
    ' row per event.
    <Fact>
    Public Sub BitacoraExportsToAnXlsFile()
        Db.Exec("insert into historia (fecha, hora, nombre, particion, tipo, codigo, descripcion, comentario, num_part, cuenta_mst, prioridad, estacion, opr) values ('2001-01-14', '10:00:00', 'T14 XLS', 'T14 PART', 'ALARMA', '130', 'T14 ROBO <XLS>', 'T14 ATENDIDO', '001', 'T14X', '1', '0', 'T14 OPR')", "bit_tellatra")
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath(), "T14X_bitacora.xls")
        IO.File.Delete(archivo)
        Cierra.Add("")
        En(Sub()
               Dim f = Tellatra.My.MyProject.Forms.frm_rep_bit
               f.Show()
               f.DateTimePicker1.Value = New Date(2001, 1, 14)
               f.DateTimePicker2.Value = New Date(2001, 1, 14)
               f.CheckBox1.Checked = True
               f.SaveFileDialog1.FileName = archivo
               Llama(f, "Button1_Click", f, EventArgs.Empty)
               f.Close()
           End Sub)
        Dim hoja = XDocument.Load(archivo)
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim filas = hoja.Descendants(ss + "Row").Select(Function(x) x.Elements(ss + "Cell").Select(Function(c) c.Value).ToList()).ToList()
        Assert.Equal(2, filas.Count)
        Dim columna = filas(0).IndexOf("descripcion")
        Assert.Equal("T14 ROBO XLS", filas(1)(columna))
        Assert.Equal("T14X", filas(1)(filas(0).IndexOf("cuenta_mst")))
    End Sub
End Class
