Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, the screens opened from the monitor's menus, behind the licence check (as in TellatraTests: what
' frmpass_Load runs after the check, then each screen's own handlers on a thread with a message loop, where the
' program's default form instances live).
Public Class MenuScreensTests
    Public Sub New()
        Prepara()
        Cierra.Clear()
    End Sub

    ' Opens the screen from the monitor's menu (its own handler, a modal dialog); once it shows, the test fills it
    ' and presses the button, as the operator does.
    Private Shared Sub DesdeMenu(Of T As Form)(menu As String, llena As Action(Of T), boton As String)
        Modal(Of T)(Monitor, menu, Sub(f)
                                       llena(f)
                                       If boton IsNot Nothing Then Llama(f, boton, f, EventArgs.Empty)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub PollingScreenWritesTheRowTheControlServicePings()
        Db.Exec("delete from polling where cuenta = 'T17P'")
        Try
            DesdeMenu(Of Tellatra.frm_polling)("PollingDeREDToolStripMenuItem_Click", Sub(f)
                                                                            f.TextBox1.Text = "T17P"
                                                                            f.TextBox2.Text = "127"
                                                                            f.TextBox3.Text = "0"
                                                                            f.TextBox4.Text = "0"
                                                                            f.TextBox5.Text = "1"
                                                                        End Sub, "Button1_Click")
            Assert.Equal("127.0.0.1 True", Db.Scalar("select concat(ip1, '.', ip2, '.', ip3, '.', ip4, ' ', activo) from polling where cuenta = 'T17P'"))
            ' Picking the row and unticking Activo updates it.
            DesdeMenu(Of Tellatra.frm_polling)("PollingDeREDToolStripMenuItem_Click", Sub(f)
                                                                            f.ListView1.FocusedItem = f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T17P")
                                                                            Llama(f, "ListView1_Click", f.ListView1, EventArgs.Empty)
                                                                            f.CheckBox1.Checked = False
                                                                        End Sub, "Button1_Click")
            Assert.Equal("1 127.0.0.1 False", Db.Scalar("select concat(count(*), ' ', max(ip1), '.', max(ip2), '.', max(ip3), '.', max(ip4), ' ', max(activo)) from polling where cuenta = 'T17P'"))
        Finally
            Db.Exec("delete from polling where cuenta = 'T17P'")
        End Try
    End Sub

    <Fact>
    Public Sub GpsReceiverScreenSetsThePortsTheGpsServiceListensOn()
        Db.Exec("drop table if exists puerto_ip_gps_t17")
        Db.Exec("create table puerto_ip_gps_t17 as select * from puerto_ip_gps")
        Db.Exec("delete from puerto_ip_gps")
        Try
            DesdeMenu(Of Tellatra.Frm_gps_conf)("ReceiberGPSToolStripMenuItem_Click", Sub(f)
                                                                             f.TextBox1.Text = "17001"
                                                                             f.TextBox2.Text = "17002"
                                                                         End Sub, "Button1_Click")
            Assert.Equal("1 17001 17002", Db.Scalar("select concat(count(*), ' ', max(puerto_ebs), ' ', max(puerto_sky)) from puerto_ip_gps"))
        Finally
            Db.Exec("delete from puerto_ip_gps")
            Db.Exec("insert into puerto_ip_gps select * from puerto_ip_gps_t17")
            Db.Exec("drop table puerto_ip_gps_t17")
        End Try
    End Sub

    <Fact>
    Public Sub ExternalAppScreenSetsTheAddressEventsArePostedTo()
        Db.Exec("drop table if exists app_ext_web_t17")
        Db.Exec("create table app_ext_web_t17 as select * from app_ext_web")
        Db.Exec("delete from app_ext_web")
        Try
            DesdeMenu(Of Tellatra.Frm_app_ext)("AppExternaToolStripMenuItem_Click", Sub(f)
                                                                            f.TextBox1.Text = "http://127.0.0.1:17017/eventos"
                                                                            f.CheckBox1.Checked = True
                                                                        End Sub, "Button1_Click")
            Assert.Equal("1 http://127.0.0.1:17017/eventos True", Db.Scalar("select concat(count(*), ' ', max(address), ' ', max(enable)) from app_ext_web"))
        Finally
            Db.Exec("delete from app_ext_web")
            Db.Exec("insert into app_ext_web select * from app_ext_web_t17")
            Db.Exec("drop table app_ext_web_t17")
        End Try
    End Sub
    <Fact>
    Public Sub SerialReceiverScreenSavesOnePortAndAsksTheServiceToReopenIt()
        Db.Exec("drop table if exists puerto_t17")
        Db.Exec("create table puerto_t17 as select * from puerto")
        Db.Exec("delete from puerto")
        Try
            DesdeMenu(Of Tellatra.frm_conf_ser)("ReceiberSerialToolStripMenuItem1_Click", Sub(f)
                                                                             f.ComboBox13.SelectedItem = "COM7"
                                                                             f.ComboBox14.SelectedItem = "2400"
                                                                             f.ComboBox15.SelectedItem = "7"
                                                                             f.ComboBox16.SelectedItem = "Pair"
                                                                             f.ComboBox17.SelectedItem = "2"
                                                                             f.ComboBox18.SelectedItem = "SIA"
                                                                             f.Button3.PerformClick()
                                                                         End Sub, Nothing)
            Assert.Equal("1 COM7 2400 7 Pair 2 False True False True", Db.Scalar("select concat(count(*), ' ', max(puerto3), ' ', max(velocidad3), ' ', max(Num_bits3), ' ', max(pariedad3), ' ', max(bits3), ' ', max(surgard3), ' ', max(sia3), ' ', max(ademco3), ' ', max(conectar3)) from puerto"))
            Assert.Equal("", Db.Scalar("select coalesce(puerto1, '') from puerto"))
        Finally
            Db.Exec("delete from puerto")
            Db.Exec("insert into puerto select * from puerto_t17")
            Db.Exec("drop table puerto_t17")
        End Try
    End Sub
    <Fact>
    Public Sub SmsScreenSavesTheModemsTheSmsServiceOpensOnExit()
        Db.Exec("drop table if exists sms_conf_t17")
        Db.Exec("create table sms_conf_t17 as select * from sms_conf")
        Db.Exec("delete from sms_conf")
        Try
            DesdeMenu(Of Tellatra.frm_conf_sms)("MensajesSMSToolStripMenuItem_Click", Sub(f)
                                                                             f.TextBox1.Text = "CENTRAL T17"
                                                                             f.ComboBox6.SelectedItem = "COM3"
                                                                             f.ComboBox7.SelectedItem = "115200"
                                                                             f.ComboBox9.SelectedItem = "Impar"
                                                                             f.TextBox3.Text = "1717"
                                                                         End Sub, "SalirToolStripMenuItem_Click")
            Assert.Equal("1 CENTRAL T17 COM3 115200 8 Impar 1 1717", Db.Scalar("select concat(count(*), ' ', max(empresa), ' ', max(puerto2), ' ', max(velocidad2), ' ', max(num_bits2), ' ', max(pariedad2), ' ', max(bits2), ' ', max(pin_cod2)) from sms_conf"))
        Finally
            Db.Exec("delete from sms_conf")
            Db.Exec("insert into sms_conf select * from sms_conf_t17")
            Db.Exec("drop table sms_conf_t17")
        End Try
    End Sub

    <Fact>
    Public Sub StationsScreenKeepsOneRowPerTickedStation()
        Db.Exec("drop table if exists estaciones_t17")
        Db.Exec("create table estaciones_t17 as select * from estaciones")
        Db.Exec("delete from estaciones")
        Db.Exec("insert into estaciones (numero) values ('2')")
        Try
            DesdeMenu(Of Tellatra.frm_estaciones)("Button3_Click", Sub(f)
                                                                               Assert.True(f.CheckBox2.Checked)
                                                                               f.CheckBox2.Checked = False
                                                                               f.CheckBox7.Checked = True
                                                                               f.CheckBox10.Checked = True
                                                                           End Sub, "Button1_Click")
            Assert.Equal("0,7", Db.Scalar("select group_concat(numero order by numero) from estaciones"))
        Finally
            Db.Exec("delete from estaciones")
            Db.Exec("insert into estaciones select * from estaciones_t17")
            Db.Exec("drop table estaciones_t17")
        End Try
    End Sub
    <Fact>
    Public Sub CompaniesScreenAddsAndEditsTheCompanyTheServicesRead()
        Db.Exec("delete from empresas where nombre = 'T17 EMPRESA'")
        Try
            DesdeMenu(Of Tellatra.Frm_empresas)("EmpresasToolStripMenuItem_Click", Sub(f)
                                                                             f.TextBox1.Text = "T17 EMPRESA"
                                                                             f.TextBox4.Text = "1700"
                                                                             f.TextBox5.Text = "1799"
                                                                             f.TextBox9.Text = "127.0.0.1"
                                                                             f.CheckBox1.Checked = True
                                                                         End Sub, "Button1_Click")
            Assert.Equal("1700 1799 127.0.0.1 True", Db.Scalar("select concat(cta_ini, ' ', cta_fin, ' ', mail_add_emp, ' ', tls_mail_emp) from empresas where nombre = 'T17 EMPRESA'"))
            ' Picked from the list and given a forwarding address, the same row changes.
            DesdeMenu(Of Tellatra.Frm_empresas)("EmpresasToolStripMenuItem_Click", Sub(f)
                                                                             f.ListView1.FocusedItem = f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "T17 EMPRESA")
                                                                             Llama(f, "ListView1_Click", f.ListView1, EventArgs.Empty)
                                                                             f.TextBox6.Text = "127.0.0.1:17017"
                                                                         End Sub, "Button1_Click")
            Assert.Equal("1 1700 127.0.0.1:17017", Db.Scalar("select concat(count(*), ' ', max(cta_ini), ' ', max(forwarding)) from empresas where nombre = 'T17 EMPRESA'"))
        Finally
            Db.Exec("delete from empresas where nombre = 'T17 EMPRESA'")
        End Try
    End Sub
    <Fact>
    Public Sub UserSearchFindsTheDelegatesByNameOneAfterAnother()
        Db.Exec("delete from usuarios where nombre like 'T17 DELEGADO%'")
        Db.Exec("insert into usuarios (usr, nombre, cuenta_mst, num_part, nom_cuenta, particion, clave) values ('003', 'T17 DELEGADO UNO', 'T17A', '001', 'CLIENTE T17A', 'OFICINA', 'ROSA'), ('004', 'T17 DELEGADO DOS', 'T17B', '002', 'CLIENTE T17B', 'BODEGA', 'LIRIO')")
        Try
            Dim vistos As New List(Of String)
            DesdeMenu(Of Tellatra.frm_bscUsr)("BuscarUsuariosToolStripMenuItem_Click", Sub(f)
                   f.TextBox1.Text = "T17 DELEGADO"
                   Llama(f, "Button1_Click", f, EventArgs.Empty)
                   vistos.Add(f.TextBox3.Text & " " & f.TextBox6.Text & " " & f.TextBox8.Text)
                   Llama(f, "Button2_Click", f, EventArgs.Empty)
                   vistos.Add(f.TextBox3.Text & " " & f.TextBox6.Text & " " & f.TextBox8.Text)
                   f.TextBox1.Text = "LIRIO"
                   Llama(f, "Button1_Click", f, EventArgs.Empty)
                   vistos.Add(f.TextBox2.Text & " " & f.TextBox7.Text)
               End Sub, Nothing)
            Assert.Equal({"T17A OFICINA T17 DELEGADO UNO", "T17B BODEGA T17 DELEGADO DOS", "LIRIO 004"}, vistos.ToArray())
        Finally
            Db.Exec("delete from usuarios where nombre like 'T17 DELEGADO%'")
        End Try
    End Sub
    <Fact>
    Public Sub WhatsAppScreenSetsTheRowTheTelegramServiceStartsFrom()
        Db.Exec("drop table if exists whats_cfg_t17")
        Db.Exec("create table whats_cfg_t17 as select * from whats_cfg")
        Db.Exec("delete from whats_cfg")
        Db.Exec("insert into whats_cfg (empresa, estado) values ('ANTES', 'True')")
        Try
            DesdeMenu(Of Tellatra.frm_conf_whats)("WathsappToolStripMenuItem_Click", Sub(f)
                                                                               Assert.Equal("ANTES", f.TextBox1.Text)
                                                                               f.TextBox1.Text = "CENTRAL T17"
                                                                               f.TextBox2.Text = "17:TOKEN"
                                                                               f.TextBox4.Text = "http://127.0.0.1:17017/relay"
                                                                           End Sub, "Button1_Click")
            Assert.Equal("1 CENTRAL T17 17:TOKEN http://127.0.0.1:17017/relay True", Db.Scalar("select concat(count(*), ' ', max(empresa), ' ', max(password), ' ', max(url_svr), ' ', max(estado)) from whats_cfg"))
        Finally
            Db.Exec("delete from whats_cfg")
            Db.Exec("insert into whats_cfg select * from whats_cfg_t17")
            Db.Exec("drop table whats_cfg_t17")
        End Try
    End Sub
End Class
