Imports System.Windows.Forms

' 012 Tellatra, the account settings screens behind the licence check: frm_misc from the
' monitor's menu and the screens it opens, the notice-contact screens of an account and of a group, and the account
' screens frm_client opens (groups, panel, IP cameras, external-app types). Each test works a screen through its
' own handlers on the UI thread of TellatraUi and reads the rows it wrote.
Public Class AccountSettingsTests
    Implements IDisposable

    Public Sub New()
        Prepara()
        Cierra.Clear()
        Db.Exec("delete from tipos where nombre = 'T15B TIPO'")
        Db.Exec("insert into tipos (nombre) values ('T15B TIPO')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cierra.Clear()
        Db.Exec("delete from tipos where nombre = 'T15B TIPO'")
        For Each t In {"sms_msj_conf", "sms_msj_tipo", "correos_conf", "correos_tipo", "whats_msj_conf", "whats_msj_tipo", "app_ext_web_tipo"}
            Db.Exec("delete from " & t & " where cuenta like 'T15B%'")
        Next
        For Each t In {"sms_msj_group_conf", "sms_msj_group_tipo", "correos_group_conf", "correos_group_tipo", "whats_msj_group_conf", "whats_msj_group_tipo"}
            Db.Exec("delete from " & t & " where grupo like 'T15B%'")
        Next
        For Each t In {"cliente"}
            Db.Exec("delete from " & t & " where cuenta like 'T15B%'")
        Next
        For Each t In {"particiones", "zonas", "panel", "camaraIP", "grupos1"}
            Db.Exec("delete from " & t & " where cuenta_mst like 'T15B%'")
        Next
        Db.Exec("delete from grupos where nombre like 'T15B%'")
        Db.Exec("delete from feriado where motivo like 'T15B%'")
        Db.Exec("delete from tiempo_temp where tipo = 'T15B TIPO'")
        Db.Exec("delete from clacificar where nombre like 'T15B%'")
        Db.Exec("delete from comentarios where comentario1 like 'T15B%'")
    End Sub

    ' frm_misc from the monitor's menu (Miscellaneous).
    Private Shared Sub Misc(pestana As Integer, llena As Action(Of Tellatra.frm_misc))
        Modal(Of Tellatra.frm_misc)(Monitor, "MiscelaneasToolStripMenuItem_Click", Sub(f)
                                                                                     f.TabControl1.SelectedIndex = pestana
                                                                                     llena(f)
                                                                                 End Sub)
    End Sub

    ' Picks a row of a list as the operator's click does (selection and focus).
    Private Shared Sub Elige(lista As ListView, texto As String, Optional columna As Integer = 0)
        Dim item As ListViewItem = lista.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(columna).Text = texto)
        lista.FocusedItem = item
        item.Selected = True
    End Sub

    ' Ticks an event type in the types list of a contact screen.
    Private Shared Sub Marca(tipos As ListView, tipo As String)
        tipos.Items.Cast(Of ListViewItem).First(Function(i) i.Text = tipo).Checked = True
    End Sub

    ' A screen frm_client opens for the account it shows (T15B, loaded as frm_opclient loads it), through the handler
    ' of frm_client that opens it. The screen is disposed before frm_client, its owner, closes.
    Private Shared Sub DesdeCliente(Of T As Form)(handler As String, llena As Action(Of T))
        If Db.Scalar("select count(*) from cliente where cuenta = 'T15B'") = "0" Then Db.Exec("insert into cliente (cuenta, nombre) values ('T15B', 'CLIENTE T15B')")
        En(Sub()
               Tellatra.My.MyProject.Forms.frm_client.carga_cta("T15B")
               Tellatra.My.MyProject.Forms.frm_client.Show()
           End Sub)
        Dim abierta As T = Nothing
        Try
            Modal(Of T)(Lee(Function() Tellatra.My.MyProject.Forms.frm_client), handler, Sub(f)
                                                                                           abierta = f
                                                                                           llena(f)
                                                                                       End Sub)
        Finally
            En(Sub()
                   If abierta IsNot Nothing Then abierta.Dispose()
                   Tellatra.My.MyProject.Forms.frm_client.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub HolidaysAreStoredAsDayMonthYearWhenAddedAndWhenEdited()
        ' Added on a machine whose short date is month first, the holiday is still stored day first.
        Misc(3, Sub(f)
                 Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                 f.DateTimePicker1.Value = New Date(2031, 12, 25)
                 f.TextBox14.Text = "T15B NAVIDAD"
                 Llama(f, "Button16_Click", f, EventArgs.Empty)
             End Sub)
        Assert.Equal("25/12/2031", Db.Scalar("select fecha_fer from feriado where motivo = 'T15B NAVIDAD'"))
        Misc(3, Sub(f)
                 Elige(f.ListView4, "T15B NAVIDAD", 2)
                 f.DateTimePicker1.Value = New Date(2031, 12, 24)
                 f.TextBox14.Text = "T15B NOCHEBUENA"
                 Llama(f, "Button15_Click", f, EventArgs.Empty)
             End Sub)
        Assert.Equal("1 24/12/2031", Db.Scalar("select concat(count(*), ' ', max(fecha_fer)) from feriado where motivo like 'T15B%'"))
    End Sub

    <Fact>
    Public Sub BackupFolderAndIntervalKeepOneRowAndBackupNowMovesTheDateBack()
        Db.WithTableSaved("backup", Sub()
                             Misc(4, Sub(f)
                                      f.ComboBox1.Text = "3"
                                      f.Label14.Text = "/tmp/t15b_backup"
                                      Llama(f, "Button22_Click", f, EventArgs.Empty)
                                      Llama(f, "Button22_Click", f, EventArgs.Empty)
                                  End Sub)
                             Assert.Equal("1 3 /tmp/t15b_backup", Db.Scalar("select concat(count(*), ' ', max(intervalo), ' ', max(ubicacion_back)) from backup"))
                             Misc(4, Sub(f)
                                      Assert.Equal("/tmp/t15b_backup", f.Label14.Text)
                                      Llama(f, "Button17_Click_1", f, EventArgs.Empty)
                                  End Sub)
                             Assert.Equal(Format(Today.AddDays(-4), "dd/MM/yyyy"), Db.Scalar("select fecha from backup"))
                         End Sub)
    End Sub

    <Fact>
    Public Sub DisabledStationIsListedOnceAndAuditedByTheOperator()
        Db.WithTableSaved("deshabilita_est", Sub()
                                      Misc(5, Sub(f)
                                               f.ComboBox2.Text = "7"
                                               Llama(f, "Button23_Click", f, EventArgs.Empty)
                                               f.ComboBox2.Text = "7"
                                               Llama(f, "Button23_Click", f, EventArgs.Empty)
                                               Assert.Equal(1, f.ListView5.Items.Count)
                                           End Sub)
                                      Assert.Equal("1 7", Db.Scalar("select concat(count(*), ' ', max(numero)) from deshabilita_est"))
                                  End Sub)
    End Sub

    <Fact>
    Public Sub AccountRenumberingMovesTheClientAndItsRowsOnEnter()
        Db.Exec("insert into cliente (cuenta, nombre) values ('T15B', 'CLIENTE T15B')")
        Db.Exec("insert into particiones (cuenta_mst, num_part, particion) values ('T15B', '001', 'OFICINA')")
        Db.Exec("insert into zonas (cuenta_mst, zona, num_part, descripcion) values ('T15B', '001', '001', 'PUERTA')")
        Misc(6, Sub(f)
                 f.ComboBox3.SelectedItem = "CLIENTE T15B - T15B"
                 f.TextBox15.Text = "T15B2"
                 Llama(f, "TextBox15_KeyDown", f.TextBox15, New KeyEventArgs(Keys.Enter))
             End Sub)
        Assert.Equal("T15B2 T15B2 T15B2", Db.Scalar("select concat(c.cuenta, ' ', p.cuenta_mst, ' ', z.cuenta_mst) from cliente c, particiones p, zonas z where c.nombre = 'CLIENTE T15B' and p.particion = 'OFICINA' and p.cuenta_mst like 'T15B%' and z.descripcion = 'PUERTA' and z.cuenta_mst like 'T15B%'"))
    End Sub

    <Fact>
    Public Sub EventDelayIsStoredPerType()
        Misc(7, Sub(f)
                 f.ComboBox4.SelectedItem = "T15B TIPO"
                 f.DateTimePicker2.Value = Today.AddMinutes(5)
                 Llama(f, "Button29_Click", f, EventArgs.Empty)
                 Assert.Contains("T15B TIPO", f.ListView6.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
             End Sub)
        Assert.Equal("00:05:00", Db.Scalar("select time_format(tiempo, '%H:%i:%s') from tiempo_temp where tipo = 'T15B TIPO'"))
    End Sub

    <Fact>
    Public Sub ClassificationsAreAddedAndMadeCompulsory()
        Db.WithTableSaved("clacifi_obl", Sub()
                                  Misc(8, Sub(f)
                                           Llama(f, "Button32_Click", f, EventArgs.Empty)
                                           f.TextBox16.Text = "T15B FALSA ALARMA"
                                           Llama(f, "Button31_Click", f, EventArgs.Empty)
                                           Assert.Contains("T15B FALSA ALARMA", f.ListView7.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                           f.CheckBox1.Checked = True
                                       End Sub)
                                  Assert.Equal("1", Db.Scalar("select count(*) from clacificar where nombre = 'T15B FALSA ALARMA'"))
                                  Assert.Equal("True", Db.Scalar("select obligatorio from clacifi_obl"))
                              End Sub)
    End Sub

    <Fact>
    Public Sub XmlExportOfAnAccountImportsBackAfterItIsDeleted()
        Dim carpeta As String = "/tmp/t15b_xml"
        If IO.Directory.Exists(carpeta) Then IO.Directory.Delete(carpeta, True)
        IO.Directory.CreateDirectory(carpeta)
        Db.Exec("insert into cliente (cuenta, nombre, direccion) values ('T15B', 'CLIENTE T15B', 'CALLE 15 & 16')")
        Db.Exec("insert into zonas (cuenta_mst, zona, num_part, descripcion) values ('T15B', '001', '001', 'PUERTA')")
        ' The folder and file dialogs are accepted as soon as they show, with the path set before.
        Cierra.Add("")
        Misc(6, Sub(f)
                 Modal(Of Tellatra.Frm_export)(f, "Button27_Click", Sub(x)
                                                                          x.FolderBrowserDialog1.SelectedPath = carpeta
                                                                          x.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T15B").Checked = True
                                                                          Llama(x, "Button1_Click", x, EventArgs.Empty)
                                                                      End Sub)
             End Sub)
        Dim archivo As String = IO.Directory.GetFiles(carpeta).Single()
        Assert.Contains("CALLE 15", IO.File.ReadAllText(archivo))
        Db.Exec("delete from cliente where cuenta = 'T15B'")
        Db.Exec("delete from zonas where cuenta_mst = 'T15B'")
        Misc(6, Sub(f)
                 f.OpenFileDialog1.FileName = archivo
                 Llama(f, "Button28_Click", f, EventArgs.Empty)
             End Sub)
        Assert.Equal("CALLE 15 & 16 PUERTA", Db.Scalar("select concat(c.direccion, ' ', z.descripcion) from cliente c, zonas z where c.cuenta = 'T15B' and z.cuenta_mst = 'T15B'"))
    End Sub

    <Fact>
    Public Sub GroupMadeInMiscGetsMailContactsWithTheirTypes()
        Misc(1, Sub(f)
                 f.TextBox11.Text = "T15B GRUPO"
                 f.TextBox12.Text = "BANCOS"
                 Llama(f, "Button7_Click", f, EventArgs.Empty)
                 Elige(f.ListView2, "T15B GRUPO")
                 Modal(Of Tellatra.frm_correos_group)(f, "Button18_Click", Sub(c)
                                                                                  c.TextBox1.Text = "t15b@correo.example"
                                                                                  Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                  Elige(c.ListView1, "t15b@correo.example", 1)
                                                                                  Marca(c.ListView2, "T15B TIPO")
                                                                              End Sub)
             End Sub)
        Assert.Equal("BANCOS", Db.Scalar("select descripcion from grupos where nombre = 'T15B GRUPO'"))
        Assert.Equal("t15b@correo.example T15B TIPO", Db.Scalar("select concat(c.mail, ' ', t.tipo) from correos_group_conf c, correos_group_tipo t where c.grupo = 'T15B GRUPO' and t.grupo = c.grupo and t.id_mail = c.id"))
    End Sub

    <Fact>
    Public Sub GroupSmsAndWhatsAppContactsGetTheirTypes()
        Db.Exec("insert into grupos (nombre, descripcion) values ('T15B GRUPO', 'BANCOS')")
        Misc(1, Sub(f)
                 Elige(f.ListView2, "T15B GRUPO")
                 Modal(Of Tellatra.frm_sms_group)(f, "Button19_Click", Sub(c)
                                                                              c.TextBox1.Text = "0991515"
                                                                              c.RadioButton2.Checked = True
                                                                              Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                              Elige(c.ListView1, "0991515", 1)
                                                                              Marca(c.ListView2, "T15B TIPO")
                                                                          End Sub)
                 Modal(Of Tellatra.frm_whats_group)(f, "Button25_Click", Sub(c)
                                                                                c.TextBox1.Text = "0991516"
                                                                                c.RadioButton1.Checked = True
                                                                                Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                Elige(c.ListView1, "0991516", 1)
                                                                                Marca(c.ListView2, "T15B TIPO")
                                                                            End Sub)
             End Sub)
        Assert.Equal("0991515 2 T15B TIPO", Db.Scalar("select concat(c.num_sms, ' ', c.puerto, ' ', t.tipo) from sms_msj_group_conf c, sms_msj_group_tipo t where c.grupo = 'T15B GRUPO' and t.grupo = c.grupo and t.id_sms = c.id"))
        Assert.Equal("0991516 True T15B TIPO", Db.Scalar("select concat(c.num_sms, ' ', c.send_telegram, ' ', t.tipo) from whats_msj_group_conf c, whats_msj_group_tipo t where c.grupo = 'T15B GRUPO' and t.grupo = c.grupo and t.id_sms = c.id"))
    End Sub

    <Fact>
    Public Sub StockCommentsAndAdministrationContactsFromMisc()
        Db.WithTableSaved("administracion", Sub()
                                     Misc(0, Sub(f)
                                              Modal(Of Tellatra.frm_comentarios)(f, "ToolStripMenuItem1_Click", Sub(c)
                                                                                                                    c.TextBox1.Text = "T15B CLIENTE AVISADO"
                                                                                                                    Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                                                End Sub)
                                              Modal(Of Tellatra.frm_admin)(f, "AdministraciónToolStripMenuItem_Click", Sub(c)
                                                                                                                          c.TextBox1.Text = "admin15@correo.example"
                                                                                                                          c.TextBox2.Text = "0991517"
                                                                                                                      End Sub)
                                          End Sub)
                                     Assert.Equal("1", Db.Scalar("select count(*) from comentarios where comentario1 = 'T15B CLIENTE AVISADO' and estacion = '0'"))
                                     Assert.Equal("1 admin15@correo.example 0991517", Db.Scalar("select concat(count(*), ' ', max(correo), ' ', max(sms)) from administracion"))
                                 End Sub)
    End Sub

    <Fact>
    Public Sub AccountSmsMailAndWhatsAppContactsGetTheirTypes()
        DesdeCliente(Of Tellatra.frm_sms)("Button6_Click", Sub(c)
                                                                                          c.TextBox1.Text = "0991518"
                                                                                          c.RadioButton1.Checked = True
                                                                                          Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                          Elige(c.ListView1, "0991518", 1)
                                                                                          Marca(c.ListView2, "T15B TIPO")
                                                                                      End Sub)
        DesdeCliente(Of Tellatra.frm_correos)("Button7_Click", Sub(c)
                                                                                                  c.TextBox1.Text = "c15@correo.example"
                                                                                                  Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                                  Elige(c.ListView1, "c15@correo.example", 1)
                                                                                                  Marca(c.ListView2, "T15B TIPO")
                                                                                              End Sub)
        DesdeCliente(Of Tellatra.frm_whats)("Button10_Click", Sub(c)
                                                                                            c.TextBox1.Text = "0991519"
                                                                                            c.RadioButton2.Checked = True
                                                                                            Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                            Elige(c.ListView1, "0991519", 1)
                                                                                            Marca(c.ListView2, "T15B TIPO")
                                                                                        End Sub)
        Assert.Equal("0991518 1 T15B TIPO", Db.Scalar("select concat(c.num_sms, ' ', c.puerto, ' ', t.tipo) from sms_msj_conf c, sms_msj_tipo t where c.cuenta = 'T15B' and t.cuenta = c.cuenta and t.id_sms = c.id"))
        Assert.Equal("c15@correo.example T15B TIPO", Db.Scalar("select concat(c.mail, ' ', t.tipo) from correos_conf c, correos_tipo t where c.cuenta = 'T15B' and t.cuenta = c.cuenta and t.id_mail = c.id"))
        Assert.Equal("0991519 True T15B TIPO", Db.Scalar("select concat(c.num_sms, ' ', c.send_whatsapp, ' ', t.tipo) from whats_msj_conf c, whats_msj_tipo t where c.cuenta = 'T15B' and t.cuenta = c.cuenta and t.id_sms = c.id"))
    End Sub

    <Fact>
    Public Sub ExternalAppTypesAreTickedPerAccount()
        DesdeCliente(Of Tellatra.Frm_App_Ext_Tipo)("Button14_Click", Sub(c) Marca(c.ListView2, "T15B TIPO"))
        Assert.Equal("1", Db.Scalar("select count(*) from app_ext_web_tipo where cuenta = 'T15B' and tipo = 'T15B TIPO'"))
        DesdeCliente(Of Tellatra.Frm_App_Ext_Tipo)("Button14_Click", Sub(c)
                                                                                                         Dim item = c.ListView2.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T15B TIPO")
                                                                                                         Assert.True(item.Checked)
                                                                                                         item.Checked = False
                                                                                                     End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from app_ext_web_tipo where cuenta = 'T15B'"))
    End Sub

    <Fact>
    Public Sub AccountJoinsAndLeavesAGroup()
        Db.Exec("insert into grupos (nombre, descripcion) values ('T15B GRUPO', 'BANCOS')")
        DesdeCliente(Of Tellatra.Frm_grupo)("Button8_Click", Sub(f)
                                                                         f.ComboBox1.SelectedItem = "T15B GRUPO"
                                                                         Assert.Equal("BANCOS", f.Label3.Text)
                                                                         Llama(f, "Button1_Click", f, EventArgs.Empty)
                                                                         Llama(f, "Button1_Click", f, EventArgs.Empty)
                                                                     End Sub)
        Assert.Equal("1", Db.Scalar("select count(*) from grupos g, grupos1 m where m.cuenta_mst = 'T15B' and m.id_grupo = g.id and g.nombre = 'T15B GRUPO'"))
        DesdeCliente(Of Tellatra.Frm_grupo)("Button8_Click", Sub(f)
                                                                         Elige(f.ListView1, "T15B GRUPO")
                                                                         Llama(f, "Button2_Click", f, EventArgs.Empty)
                                                                     End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from grupos1 where cuenta_mst = 'T15B'"))
    End Sub

    <Fact>
    Public Sub PanelDataIsSavedOnLeavingTheScreen()
        DesdeCliente(Of Tellatra.Frm_panel)("ToolStripMenuItem1_Click", Sub(f)
                                                                         f.TextBox1.Text = "DSC"
                                                                         f.TextBox2.Text = "PC1864"
                                                                         f.TextBox11.Text = "127.0.0.1"
                                                                         f.DateTimePicker1.Value = New Date(2024, 3, 15)
                                                                         Llama(f, "SalirToolStripMenuItem_Click", f, EventArgs.Empty)
                                                                     End Sub)
        Assert.Equal("1 DSC PC1864 127.0.0.1 15/03/2024", Db.Scalar("select concat(count(*), ' ', max(marca), ' ', max(modelo), ' ', max(direccion_ip), ' ', max(fecha_inst)) from panel where cuenta_mst = 'T15B'"))
        DesdeCliente(Of Tellatra.Frm_panel)("ToolStripMenuItem1_Click", Sub(f)
                                                                            Assert.Equal("DSC CLIENTE T15B", f.TextBox1.Text & " " & f.Label10.Text)
                                                                            Assert.Equal(New Date(2024, 3, 15), f.DateTimePicker1.Value.Date)
                                                                        End Sub)
        Assert.Equal("1", Db.Scalar("select count(*) from panel where cuenta_mst = 'T15B'"))
    End Sub

    <Fact>
    Public Sub IpCameraIsAddedEditedAndDeleted()
        DesdeCliente(Of Tellatra.Frm_Cam_IP)("CámarasIPToolStripMenuItem_Click", Sub(f)
                                                                          Llama(f, "Button1_Click", f, EventArgs.Empty)
                                                                          f.TextBox1.Text = "127.0.0.1:8015"
                                                                          f.TextBox2.Text = "PATIO"
                                                                          f.ComboBox1.Text = "003"
                                                                          f.CheckBox2.Checked = True
                                                                          Llama(f, "Button1_Click", f, EventArgs.Empty)
                                                                          Elige(f.ListView1, "PATIO")
                                                                          Llama(f, "ListView1_Click", f.ListView1, EventArgs.Empty)
                                                                          Assert.Equal("127.0.0.1:8015", f.TextBox1.Text)
                                                                          f.TextBox2.Text = "BODEGA"
                                                                          Llama(f, "Button1_Click", f, EventArgs.Empty)
                                                                      End Sub)
        Assert.Equal("1 BODEGA 127.0.0.1:8015 003 True", Db.Scalar("select concat(count(*), ' ', max(area), ' ', max(direccion_IP), ' ', max(zona), ' ', max(vlc_player)) from camaraIP where cuenta_mst = 'T15B'"))
        DesdeCliente(Of Tellatra.Frm_Cam_IP)("CámarasIPToolStripMenuItem_Click", Sub(f)
                                                                          Elige(f.ListView1, "BODEGA")
                                                                          Llama(f, "Button2_Click", f, EventArgs.Empty)
                                                                      End Sub)
        Assert.Equal("0", Db.Scalar("select count(*) from camaraIP where cuenta_mst = 'T15B'"))
    End Sub
End Class
