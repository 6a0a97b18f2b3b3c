Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, the settings screens (event code tables, operators, mail server, report logo, disabled accounts,
' licence registration, modem test), behind the licence check: what frmpass_Load runs after the check, a login
' (the screens read the monitor's shared recordsets), then each screen's own handlers on the UI thread.
Public Class SettingsScreensTests
    Implements IDisposable

    Public Sub New()
        Db.Exec("delete from operador where indice in (1907, 977)")
        Db.Exec("insert into operador (indice, nombre, pasword, a, b, c, d, e, f, g, h, i, j) values (1907, 'T19S OPERADOR', 'CLAVE1907', 'True', 'True', 'True', 'True', 'True', 'True', 'True', 'True', 'True', 'True')")
        Prepara()
        Cierra.Clear()
        If Not Lee(Function() Monitor.Visible) Then Entra("1907", "CLAVE1907")
    End Sub

    ' The dialogs a screen raised stay owned by it; the screens are disposed here, on the UI thread, so that the
    ' finalizer, which can no longer lay a form out when the test domain unloads, has none of them left to close.
    Public Sub Dispose() Implements IDisposable.Dispose
        En(Sub()
               For Each f As Form In {Tellatra.My.MyProject.Forms.frm_tabla, Tellatra.My.MyProject.Forms.frm_opr, Tellatra.My.MyProject.Forms.Frm_smtp, Tellatra.My.MyProject.Forms.Frm_img_logo, Tellatra.My.MyProject.Forms.frm_desh, Tellatra.My.MyProject.Forms.frm_misc, Tellatra.My.MyProject.Forms.frm_reg, Tellatra.My.MyProject.Forms.Frm_pruebas}
                   f.Dispose()
               Next
           End Sub)
        Db.Exec("delete from operador where indice in (1907, 977)")
        Db.Exec("delete from historia where cuenta_mst = 'T19S' or descripcion like '%T19S%' or descripcion like '%TABLA 97 - %'", "aud_tellatra")
    End Sub

    <Fact>
    Public Sub CodeTableScreenCreatesATableAndSavesACode()
        Db.Exec("delete from tablas where tabla = '97'")
        Db.Exec("delete from tabla where tabla = '97'")
        Db.Exec("insert into tipos (nombre) values ('T19S TIPO')")
        Try
            Modal(Of Tellatra.frm_tabla)(Monitor, "TablasDeEventosToolStripMenuItem_Click", Sub(f)
                                                                                   f.ComboBox1.Text = "97"
                                                                                   Pregunta(Sub() Llama(f, "ComboBox1_Leave", f.ComboBox1, EventArgs.Empty), "Yes", "T19S TABLA")
                                                                                   f.ComboBox2.Text = "E130"
                                                                                   f.TextBox2.Text = "T19S ROBO"
                                                                                   f.ComboBox3.SelectedItem = "T19S TIPO"
                                                                                   f.ComboBox4.SelectedItem = "1"
                                                                                   Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                               End Sub)
            Assert.Equal("T19S TABLA", Db.Scalar("select nombre from tablas where tabla = '97'"))
            Assert.Equal("T19S ROBO T19S TIPO 1 False", Db.Scalar("select concat(descripcion, ' ', tipo, ' ', prioridad, ' ', nin_tra) from tabla where tabla = '97' and codigo = 'E130'"))
        Finally
            Db.Exec("delete from tablas where tabla = '97'")
            Db.Exec("delete from tabla where tabla = '97'")
            Db.Exec("delete from tipos where nombre = 'T19S TIPO'")
        End Try
    End Sub

    ' A table that has no name yet is named when it is picked; the name goes to tablas, where the list reads it.
    <Fact>
    Public Sub CodeTableScreenNamesAnUnnamedTable()
        Db.Exec("delete from tablas where tabla = '97'")
        Db.Exec("insert into tablas (tabla) values ('97')")
        Try
            Dim etiqueta As String = Nothing
            Modal(Of Tellatra.frm_tabla)(Monitor, "TablasDeEventosToolStripMenuItem_Click", Sub(f)
                                                                                   Pregunta(Sub() f.ComboBox1.SelectedItem = "97", "Yes", "T19S NOMBRE")
                                                                                   etiqueta = f.Label7.Text
                                                                               End Sub)
            Assert.Equal("T19S NOMBRE", Db.Scalar("select nombre from tablas where tabla = '97'"))
            Assert.Equal("T19S NOMBRE", etiqueta)
        Finally
            Db.Exec("delete from tablas where tabla = '97'")
            Db.Exec("delete from tabla where tabla = '97'")
        End Try
    End Sub

    <Fact>
    Public Sub OperatorScreenAddsAnOperatorWithHisRights()
        Try
            Dim listado As Boolean
            Modal(Of Tellatra.frm_opr)(Monitor, "OToolStripMenuItem_Click", Sub(f)
                                                                       f.ComboBox1.SelectedItem = "977"
                                                                       f.TextBox2.Text = "T19S NUEVO"
                                                                       f.TextBox3.Text = "2"
                                                                       f.CheckBox1.Checked = True
                                                                       f.CheckBox4.Checked = True
                                                                       Llama(f, "Button2_Click", f.Button2, EventArgs.Empty)
                                                                       listado = f.ListView1.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = "977" AndAlso i.SubItems(1).Text = "T19S NUEVO")
                                                                   End Sub)
            Assert.Equal("T19S NUEVO 2 True False False True False", Db.Scalar("select concat(nombre, ' ', estacion, ' ', a, ' ', b, ' ', c, ' ', d, ' ', j) from operador where indice = 977"))
            Assert.True(listado)
        Finally
            Db.Exec("delete from operador where indice = 977")
        End Try
    End Sub

    ' A code without its event type: the screen asks for it and saves nothing.
    <Fact>
    Public Sub CodeTableScreenWithoutEventTypeSavesNothing()
        Db.Exec("delete from tablas where tabla = '97'")
        Db.Exec("delete from tabla where tabla = '97'")
        Db.Exec("insert into tablas (tabla, nombre) values ('97', 'T19S TABLA')")
        Try
            Modal(Of Tellatra.frm_tabla)(Monitor, "TablasDeEventosToolStripMenuItem_Click", Sub(f)
                                                                                   f.ComboBox1.SelectedItem = "97"
                                                                                   f.ComboBox2.Text = "E131"
                                                                                   f.TextBox2.Text = "T19S SIN TIPO"
                                                                                   f.ComboBox4.SelectedItem = "1"
                                                                                   Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                               End Sub)
            Assert.Equal("0", Db.Scalar("select count(*) from tabla where tabla = '97'"))
        Finally
            Db.Exec("delete from tablas where tabla = '97'")
            Db.Exec("delete from tabla where tabla = '97'")
        End Try
    End Sub

    <Fact>
    Public Sub MailServerScreenWritesTheRowTheMailServiceReads()
        Db.Exec("drop table if exists smtp_t19s")
        Db.Exec("create table smtp_t19s as select * from smtp")
        Try
            Modal(Of Tellatra.Frm_smtp)(Monitor, "CorreoElectronicotoolstripmenuitem_Click", Sub(f)
                                                                                   f.TextBox1.Text = "127.0.0.1"
                                                                                   f.TextBox2.Text = "2525"
                                                                                   f.TextBox3.Text = "central"
                                                                                   f.TextBox4.Text = "clave19"
                                                                                   f.TextBox5.Text = "t19s@tellatra.test"
                                                                                   f.TextBox6.Text = "T19S EMPRESA"
                                                                                   f.TextBox7.Text = "T19S MENSAJE"
                                                                                   f.CheckBox1.Checked = True
                                                                                   Llama(f, "SalirToolStripMenuItem_Click", f, EventArgs.Empty)
                                                                               End Sub)
            Assert.Equal("127.0.0.1 2525 central clave19 t19s@tellatra.test T19S EMPRESA T19S MENSAJE True", Db.Scalar("select concat(server, ' ', puerto, ' ', usuario, ' ', clave, ' ', correo, ' ', empresa, ' ', mensaje, ' ', ssl_1) from smtp order by id limit 1"))
        Finally
            Db.Exec("delete from smtp")
            Db.Exec("insert into smtp select * from smtp_t19s")
            Db.Exec("drop table smtp_t19s")
        End Try
    End Sub

    <Fact>
    Public Sub LogoScreenStoresThePictureChosenAsJpeg()
        Db.Exec("create database if not exists db_img")
        Db.Exec("create table if not exists logo_tellatra (id serial, enable varchar(10) null, logo LONGBLOB)", "db_img")
        Db.Exec("drop table if exists logo_tellatra_t19s", "db_img")
        Db.Exec("create table logo_tellatra_t19s as select * from logo_tellatra", "db_img")
        Dim archivo As String = "/tmp/t19s_logo.bmp"
        Using b As New Drawing.Bitmap(8, 8)
            b.Save(archivo, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Try
            Dim mostrado As Boolean
            Modal(Of Tellatra.Frm_img_logo)(Monitor, "LogoTellatraToolStripMenuItem_Click", Sub(f)
                                                                                   Pregunta(Sub() Llama(f, "Button1_Click", f.Button1, EventArgs.Empty), archivo)
                                                                                   mostrado = f.PictureBox1.Image IsNot Nothing
                                                                               End Sub)
            Assert.True(mostrado)
            Assert.Equal("True FFD8", Db.Scalar("select concat(enable, ' ', hex(left(logo, 2))) from logo_tellatra order by id limit 1", "db_img"))
        Finally
            Db.Exec("delete from logo_tellatra", "db_img")
            Db.Exec("insert into logo_tellatra select * from logo_tellatra_t19s", "db_img")
            Db.Exec("drop table logo_tellatra_t19s", "db_img")
            IO.File.Delete(archivo)
        End Try
    End Sub

    ' Disabling an account lists it and stops its polling; picking it in the list and answering Yes enables it again.
    <Fact>
    Public Sub DisabledAccountsScreenDisablesAndEnablesAnAccount()
        LimpiaCuenta()
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion) values ('T19S', '001', 'T19S CASA', 'PRINCIPAL')")
        Db.Exec("insert into polling (cuenta, activo) values ('T19S', 'True')")
        Try
            Dim listado As Boolean
            Modal(Of Tellatra.frm_desh)(Monitor, "DesactivarCuentasToolStripMenuItem_Click", Sub(f)
                                                                                    f.TextBox1.Text = "T19S"
                                                                                    Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                                                                                    listado = f.ListView1.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(2).Text = "T19S" AndAlso i.SubItems(3).Text = "T19S CASA")
                                                                                End Sub)
            Assert.True(listado)
            Assert.Equal("1 T19S CASA", Db.Scalar("select concat(count(*), ' ', max(nom_cuenta)) from deshabilitada where cuenta_mst = 'T19S'"))
            Assert.Equal("False", Db.Scalar("select activo from polling where cuenta = 'T19S'"))
            Modal(Of Tellatra.frm_desh)(Monitor, "DesactivarCuentasToolStripMenuItem_Click", Sub(f)
                                                                                    Dim item As ListViewItem = f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(2).Text = "T19S")
                                                                                    item.Selected = True
                                                                                    f.ListView1.FocusedItem = item
                                                                                    Pregunta(Sub() Llama(f, "Button2_Click", f.Button2, EventArgs.Empty), "Yes")
                                                                                End Sub)
            Assert.Equal("0", Db.Scalar("select count(*) from deshabilitada where cuenta_mst = 'T19S'"))
        Finally
            LimpiaCuenta()
        End Try
    End Sub

    Private Shared Sub LimpiaCuenta()
        For Each tabla As String In {"deshabilitada", "particiones"}
            Db.Exec("delete from " & tabla & " where cuenta_mst = 'T19S'")
        Next
        For Each tabla As String In {"polling", "correos", "whats_msj"}
            Db.Exec("delete from " & tabla & " where cuenta = 'T19S'")
        Next
        Db.Exec("drop table if exists t_T19Shistoria", "hst_Tellatra")
    End Sub

    ' The station numbers of the account open in frm_client (the screen is opened by nothing; it is shown as is).
    <Fact>
    Public Sub StationNumbersScreenAddsANumberToTheAccount()
        Db.Exec("delete from estaciones_cli where cuenta_mst = 'T19S'")
        Try
            Dim listado As Boolean
            En(Sub()
                   Tellatra.My.MyProject.Forms.frm_client.Label1.Text = "T19S"
                   Dim f As Tellatra.Frm_estacion = Tellatra.My.MyProject.Forms.Frm_estacion
                   f.Show()
                   f.ComboBox2.SelectedItem = "7"
                   Llama(f, "Button1_Click", f.Button1, EventArgs.Empty)
                   listado = f.ListView1.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = "7")
                   f.Close()
                   Tellatra.My.MyProject.Forms.frm_client.Dispose()
               End Sub)
            Assert.True(listado)
            Assert.Equal("1 7", Db.Scalar("select concat(count(*), ' ', max(numero)) from estaciones_cli where cuenta_mst = 'T19S'"))
        Finally
            Db.Exec("delete from estaciones_cli where cuenta_mst = 'T19S'")
        End Try
    End Sub

    ' The licence stays in force: a serial that is not this machine's is refused and nothing is registered
    ' (frm_reg from frm_misc's Registro menu).
    <Fact>
    Public Sub RegistrationRefusesASerialThatIsNotThisMachines()
        Dim empresa As String = Nothing
        Modal(Of Tellatra.frm_misc)(Monitor, "MiscelaneasToolStripMenuItem_Click",
                  Sub(m) Modal(Of Tellatra.frm_reg)(m, "RegistroToolStripMenuItem_Click", Sub(f)
                                                                                             Pregunta(Sub() Llama(f, "RegistroToolStripMenuItem_Click", f, EventArgs.Empty), "Yes", "T19S EMPRESA", "T19S-SERIE")
                                                                                             empresa = f.Label4.Text
                                                                                         End Sub))
        Assert.NotEqual("T19S EMPRESA", empresa)
        Assert.Equal("0", Db.Scalar("select count(*) from registro where serie = 'T19S-SERIE' or empresa = 'T19S EMPRESA'"))
    End Sub

    ' The modem test opens the modem of table puerto (COM59: the serial stand-in's 127.0.0.1:61059, where this test
    ' listens as the modem); its sample call is answered and its Contact ID frames reach receiber_serial.
    <Fact>
    Public Sub ModemTestAnswersTheSampleCallAndStoresItsFrames()
        Db.Exec("drop table if exists puerto_t19s")
        Db.Exec("create table puerto_t19s as select * from puerto")
        Db.Exec("delete from puerto")
        Db.Exec("insert into puerto (modem_port) values ('COM59')")
        Dim ultimo As String = Db.Scalar("select coalesce(max(id), 0) from receiber_serial")
        Dim modem As New TcpListener(IPAddress.Loopback, 61059)
        modem.Start()
        Dim recibido As New Text.StringBuilder
        Dim lector As New Thread(Sub()
                                     Try
                                         Using c As TcpClient = modem.AcceptTcpClient()
                                             Dim buf(1023) As Byte
                                             Dim n As Integer = c.GetStream().Read(buf, 0, buf.Length)
                                             While n > 0
                                                 SyncLock recibido
                                                     recibido.Append(Text.Encoding.ASCII.GetString(buf, 0, n))
                                                 End SyncLock
                                                 n = c.GetStream().Read(buf, 0, buf.Length)
                                             End While
                                         End Using
                                     Catch ex As Exception
                                     End Try
                                 End Sub) With {.IsBackground = True}
        lector.Start()
        Try
            Modal(Of Tellatra.Frm_pruebas)(Monitor, "PruebasToolStripMenuItem_Click", Sub(f) Llama(f, "Button1_Click", f.Button1, EventArgs.Empty))
            Assert.Equal("True Conectado", Db.Scalar("select concat(modem_estado, ' ', modem_mensaje) from puerto"))
            Assert.Equal("4 50000000078E13400001", Db.Scalar("select concat(count(*), ' ', max(left(trama, 20))) from receiber_serial where id > " & ultimo & " and canal = 'S-MODEM' and tipo = '1'"))
            Assert.True(Db.WaitFor(Function()
                                       SyncLock recibido
                                           Return recibido.ToString().Contains("at+fclass=8") AndAlso recibido.ToString().Contains("at+vls=1") AndAlso recibido.ToString().Contains("at+vts=[2300,0,10]")
                                       End SyncLock
                                   End Function, 5), recibido.ToString())
        Finally
            modem.Stop()
            Db.Exec("delete from receiber_serial where id > " & ultimo & " and canal = 'S-MODEM'")
            Db.Exec("delete from puerto")
            Db.Exec("insert into puerto select * from puerto_t19s")
            Db.Exec("drop table puerto_t19s")
        End Try
    End Sub
End Class
