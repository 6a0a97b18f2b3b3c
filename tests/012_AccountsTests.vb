Imports System.Windows.Forms

' 012 Tellatra, the account screens, behind the licence check (the tests run what frmpass_Load does after it): the
' operator opens frm_opclient from the monitor's menu and works it and the screens it opens (frm_client, frm_horarios,
' frm_zonas, frm_usr, frm_emergentes, frm_aplicar_horarios) through their own handlers, as modal dialogs on the one
' UI thread. Confirmation boxes (Yes/No) are answered Yes (TellatraUi.Pregunta); the other boxes are answered OK.
Public Class AccountsTests
    Implements IDisposable

    Public Sub New()
        Limpia()
        Db.Exec("insert into operador (indice, nombre, pasword, a, b, c, d, e, f, g, h) values (915, 'T15A OPERADOR', 'CLAVE15', 'True', 'True', 'True', 'True', 'True', 'True', 'True', 'True')")
        ' The notices go to the contacts of administracion's first row: the test sets its own there (restored after).
        admin = Db.Scalar("select concat(id, '|', coalesce(correo, ''), '|', coalesce(telegram, '')) from administracion order by id limit 1")
        If admin Is Nothing Then
            Db.Exec("insert into administracion (correo, sms, telegram, temp2) values ('t15a@example.com', '', 'T15ATELEGRAM', 'T15A')")
        Else
            Db.Exec("update administracion set correo = 't15a@example.com', telegram = 'T15ATELEGRAM' where id = " & admin.Split("|"c)(0))
        End If
        Prepara()
        Cierra.Clear()
        ' The monitor is open (its Load opens the shared recordsets the screens use); the operator is 915.
        If Not Lee(Function() Monitor.Visible) Then Entra("915", "CLAVE15")
        En(Sub()
               Monitor.Label4.Text = "915"
               ' A monitor closed earlier in the run (Frmmon_FormClosed) drops the shared recordsets its Load opened.
               If Tellatra.Module1.rst83 Is Nothing Then Tellatra.Module1.database()
           End Sub)
    End Sub

    Private ReadOnly admin As String

    Public Sub Dispose() Implements IDisposable.Dispose
        If admin IsNot Nothing Then
            Dim campos = admin.Split("|"c)
            Db.Exec("update administracion set correo = '" & campos(1) & "', telegram = '" & campos(2) & "' where id = " & campos(0))
        End If
        Limpia()
    End Sub

    Private Shared Sub Limpia()
        Db.Exec("delete from operador where indice = 915")
        Db.Exec("delete from administracion where temp2 = 'T15A'")
        For Each t In {"cliente cuenta", "particiones cuenta_mst", "horario cuenta_mst", "zonas cuenta_mst", "usuarios cuenta_mst", "emergentes cuenta_mst", "autotest cuenta_mst", "correos cuenta", "whats_msj cuenta"}
            Db.Exec("delete from " & t.Replace(" ", " where ") & " like 'T15%'")
        Next
        Db.Exec("delete from historia where cuenta_mst like 'T15%'", "aud_tellatra")
        If Db.Scalar("select count(*) from information_schema.tables where table_schema = 'db_img' and table_name = 'imagenes'") = "1" Then Db.Exec("delete from imagenes where cuenta_mst like 'T15%'", "db_img")
    End Sub

    Private Shared Sub Pulsa(f As Object, handler As String)
        Llama(f, handler, f, EventArgs.Empty)
    End Sub

    ' TellatraUi.Modal, then the screen's default instance is dropped, so the next opening gets a new one.
    Private Shared Sub Abre(Of T As Form)(opener As Object, handler As String, llena As Action(Of T))
        Modal(opener, handler, llena)
        En(Sub() Tellatra.My.MyProject.Forms.GetType().GetProperty(GetType(T).Name).SetValue(Tellatra.My.MyProject.Forms, Nothing))
    End Sub

    ' frm_opclient opened from the monitor's menu (Administrar Cuentas).
    Private Shared Sub Cuentas(llena As Action(Of Tellatra.frm_opclient))
        Abre(Of Tellatra.frm_opclient)(Monitor, "AdministrarCuentasToolStripMenuItem_Click", llena)
    End Sub

    ' Types the account in the Add tab and presses Add: crear_cli opens frm_client, where the client gets a name and
    ' address, partition 001 (table 001) is saved, a zone is added in frm_zonas, a schedule (Monday 08:00-18:00) in
    ' frm_horarios; mas does the rest; Salir saves the client.
    Private Shared Sub CreaCuenta(op As Tellatra.frm_opclient, cuenta As String, mas As Action(Of Tellatra.frm_client))
        op.TextBox1.Text = cuenta
        Abre(Of Tellatra.frm_client)(op, "Button1_Click", Sub(cl)
                                                               cl.TextBox1.Text = "CLIENTE " & cuenta
                                                               cl.TextBox2.Text = "AVENIDA " & cuenta
                                                               cl.ComboBox3.Text = "001"
                                                               cl.TextBox4.Text = "OFICINA"
                                                               cl.ComboBox4.Text = "001"
                                                               Pulsa(cl, "Button4_Click")
                                                               Abre(Of Tellatra.frm_zonas)(cl, "Button3_Click", Sub(z)
                                                                                                                     z.ComboBox1.Text = "001"
                                                                                                                     z.TextBox1.Text = "PUERTA " & cuenta
                                                                                                                     Pulsa(z, "Button1_Click")
                                                                                                                 End Sub)
                                                               Abre(Of Tellatra.frm_horarios)(cl, "Button1_Click", Sub(h)
                                                                                                                        h.DateTimePicker1.Value = Today.AddHours(8)
                                                                                                                        h.DateTimePicker8.Value = Today.AddHours(18)
                                                                                                                        h.CheckBox1.Checked = True
                                                                                                                        Pulsa(h, "SalirToolStripMenuItem_Click")
                                                                                                                    End Sub)
                                                               If mas IsNot Nothing Then mas(cl)
                                                               Pulsa(cl, "SalirToolStripMenuItem_Click")
                                                           End Sub)
    End Sub

    <Fact>
    Public Sub CreatesTwoAccountsWithPartitionZonesScheduleAndNotices()
        Cuentas(Sub(op)
                    CreaCuenta(op, "T15A", Nothing)
                    CreaCuenta(op, "T15B", Nothing)
                End Sub)
        For Each c In {"T15A", "T15B"}
            Assert.Equal("CLIENTE " & c & "|AVENIDA " & c, Db.Scalar("select concat(nombre, '|', direccion) from cliente where cuenta = '" & c & "'"))
            Assert.Equal("OFICINA|CLIENTE " & c & "|001", Db.Scalar("select concat(particion, '|', nom_cuenta, '|', tabla) from particiones where cuenta_mst = '" & c & "' and num_part = '001'"))
            Assert.Equal("PUERTA " & c, Db.Scalar("select descripcion from zonas where cuenta_mst = '" & c & "' and num_part = '001' and zona = '001'"))
            Assert.Equal("08:00:00|18:00:00|True", Db.Scalar("select concat(lun_ap1, '|', lun_ci1, '|', activo1) from horario where cuenta_mst = '" & c & "' and num_part = '001'"))
            ' The notices for the administration's contacts are queued.
            Assert.Equal("t15a@example.com", Db.Scalar("select mail from correos where cuenta = '" & c & "' and codigo = 'CNCT'"))
            Assert.Equal("T15ATELEGRAM", Db.Scalar("select num_sms1 from whats_msj where cuenta = '" & c & "' and codigo = 'CNCT'"))
        Next
        ' The new account shows in the Edit list.
        Cuentas(Sub(op) Assert.Contains("T15B", op.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)))
    End Sub

    <Fact>
    Public Sub RefusesAnEmptyOrShortAccountNumber()
        Dim antes As Integer = Avisos
        Dim clientes As String = Db.Scalar("select count(*) from cliente")
        Cuentas(Sub(op)
                    op.TextBox1.Text = ""
                    Pulsa(op, "Button1_Click")
                    op.TextBox1.Text = "T15"
                    Pulsa(op, "Button1_Click")
                End Sub)
        Assert.Equal(clientes, Db.Scalar("select count(*) from cliente"))
        ' Each refusal shows its message.
        Assert.True(Avisos >= antes + 2)
    End Sub

    <Fact>
    Public Sub EditsAnAccountOpenedFromTheListAndRenamesItsRelatedRows()
        Cuentas(Sub(op) CreaCuenta(op, "T15A", Nothing))
        Cuentas(Sub(op)
                    op.TabControl1.SelectedIndex = 1
                    Dim item = op.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T15A")
                    op.ListView1.FocusedItem = item
                    item.Selected = True
                    Abre(Of Tellatra.frm_client)(op, "ListView1_DoubleClick", Sub(cl)
                                                                                   Assert.Equal("T15A", cl.Label1.Text)
                                                                                   Assert.Equal("CLIENTE T15A", cl.TextBox1.Text)
                                                                                   cl.ComboBox3.Text = "001"
                                                                                   Pulsa(cl, "ComboBox3_SelectedIndexChanged")
                                                                                   Assert.Equal("OFICINA", cl.TextBox4.Text)
                                                                                   cl.TextBox4.Text = "BODEGA"
                                                                                   cl.TextBox1.Text = "CLIENTE EDITADO"
                                                                                   Pulsa(cl, "Button4_Click")
                                                                                   Pulsa(cl, "SalirToolStripMenuItem_Click")
                                                                               End Sub)
                End Sub)
        Assert.Equal("CLIENTE EDITADO", Db.Scalar("select nombre from cliente where cuenta = 'T15A'"))
        Assert.Equal("BODEGA|CLIENTE EDITADO", Db.Scalar("select concat(particion, '|', nom_cuenta) from zonas where cuenta_mst = 'T15A'"))
        Assert.Equal("BODEGA|CLIENTE EDITADO", Db.Scalar("select concat(particion, '|', nom_cuenta) from horario where cuenta_mst = 'T15A'"))
        ' The audit of the partition change names the operator's station and number (Frmmon.Label3 - Label4).
        Assert.EndsWith(" - 915", Db.Scalar("select opr from historia where cuenta_mst = 'T15A' and descripcion = 'CAMBIO DATOS PARTICION'", "aud_tellatra"))
    End Sub

    <Fact>
    Public Sub SearchesByAccountNameAndAddress()
        Cuentas(Sub(op)
                    CreaCuenta(op, "T15A", Nothing)
                    CreaCuenta(op, "T15B", Nothing)
                End Sub)
        Cuentas(Sub(op)
                    ' By account (List tab): the client combo gets "name - account".
                    op.TextBox3.Text = "T15B"
                    Pulsa(op, "Button3_Click")
                    Assert.Equal("CLIENTE T15B - T15B", op.ComboBox2.Text)
                    ' By name: the matching clients are shown in frm_dat_ev.
                    op.TextBox4.Text = "CLIENTE T15"
                    op.RadioButton4.Checked = True
                    Abre(Of Tellatra.frm_dat_ev)(op, "Button5_Click", Sub(d) Assert.Equal({"T15A", "T15B"}, d.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).Where(Function(t) t.StartsWith("T15")).OrderBy(Function(t) t).ToArray()))
                    ' By address, stepping with Next: the list selects the account found.
                    op.TabControl1.SelectedIndex = 1
                    op.RadioButton4.Checked = False
                    op.RadioButton5.Checked = True
                    op.TextBox4.Text = "AVENIDA T15B"
                    Pulsa(op, "Button6_Click")
                    Assert.Equal("T15B", op.ListView1.SelectedItems(0).Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub DeletesAnAccountWithItsTablesAndQueuesTheNotices()
        Cuentas(Sub(op) CreaCuenta(op, "T15A", Nothing))
        Cuentas(Sub(op)
                    op.TextBox2.Text = "T15A"
                    Pregunta(Sub() Pulsa(op, "Button2_Click"), "Yes")
                    Assert.DoesNotContain("T15A", op.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                End Sub)
        For Each t In {"cliente where cuenta", "particiones where cuenta_mst", "zonas where cuenta_mst", "horario where cuenta_mst"}
            Assert.Equal("0", Db.Scalar("select count(*) from " & t & " = 'T15A'"))
        Next
        Assert.Equal("CLIENTE T15A|t15a@example.com", Db.Scalar("select concat(nom_cuenta, '|', mail) from correos where cuenta = 'T15A' and codigo = 'ENCT'"))
    End Sub

    <Fact>
    Public Sub DeletesAPartitionWithItsTables()
        Cuentas(Sub(op) CreaCuenta(op, "T15A", Sub(cl)
                                                    cl.ComboBox3.Text = "001"
                                                    Pregunta(Sub() Pulsa(cl, "Button5_Click"), "Yes")
                                                End Sub))
        For Each t In {"particiones", "zonas", "horario"}
            Assert.Equal("0", Db.Scalar("select count(*) from " & t & " where cuenta_mst = 'T15A'"))
        Next
        Assert.Equal("CLIENTE T15A", Db.Scalar("select nombre from cliente where cuenta = 'T15A'"))
    End Sub

    <Fact>
    Public Sub AppliesTheScheduleAndTheAutotestToTickedPartitions()
        Cuentas(Sub(op)
                    CreaCuenta(op, "T15B", Nothing)
                    CreaCuenta(op, "T15A", Sub(cl)
                                               ' Monday 07:00-19:00 applied from frm_horarios to T15B.
                                               Abre(Of Tellatra.frm_horarios)(cl, "Button1_Click", Sub(h)
                                                                                                        h.DateTimePicker1.Value = Today.AddHours(7)
                                                                                                        h.DateTimePicker8.Value = Today.AddHours(19)
                                                                                                        AplicaT15B(h, "AplicarHorariosAToolStripMenuItem_Click")
                                                                                                    End Sub)
                                               ' Autotest every 2 hours applied from frm_client to T15B.
                                               cl.CheckBox1.Checked = True
                                               cl.DateTimePicker1.Value = Today.AddHours(2)
                                               AplicaT15B(cl, "Button13_Click")
                                           End Sub)
                End Sub)
        Assert.Equal("07:00:00|19:00:00", Db.Scalar("select concat(lun_ap1, '|', lun_ci1) from horario where cuenta_mst = 'T15B'"))
        Assert.Equal("True|02:00:00", Db.Scalar("select concat(test, '|', intervalo) from particiones where cuenta_mst = 'T15B'"))
        ' autotest.hor_ini is the start time of day (read as HH:mm:ss by the event service).
        Assert.Matches("^\d\d:\d\d:\d\d$", Db.Scalar("select hor_ini from autotest where cuenta_mst = 'T15B'"))
    End Sub

    <Fact>
    Public Sub AppliesAZoneAUserAndAnEmergencyNumberToTickedPartitions()
        Cuentas(Sub(op)
                    CreaCuenta(op, "T15B", Nothing)
                    CreaCuenta(op, "T15A", Sub(cl)
                                               Abre(Of Tellatra.frm_zonas)(cl, "Button3_Click", Sub(z)
                                                                                                    z.ComboBox1.Text = "002"
                                                                                                    z.TextBox1.Text = "VENTANA"
                                                                                                    AplicaT15B(z, "Button9_Click")
                                                                                                End Sub)
                                               Abre(Of Tellatra.frm_usr)(cl, "Button2_Click", Sub(u)
                                                                                                  u.ComboBox1.Text = "005"
                                                                                                  u.TextBox1.Text = "GERENTE"
                                                                                                  u.TextBox8.Text = "1234"
                                                                                                  AplicaT15B(u, "Button9_Click")
                                                                                              End Sub)
                                               Abre(Of Tellatra.frm_emergentes)(cl, "Button12_Click", Sub(em)
                                                                                                          em.TextBox1.Text = "0993333333"
                                                                                                          em.TextBox2.Text = "HERMANO"
                                                                                                          Pulsa(em, "Button1_Click")
                                                                                                          em.ListView1.FocusedItem = em.ListView1.Items(0)
                                                                                                          AplicaT15B(em, "AplicarToolStripMenuItem_Click")
                                                                                                      End Sub)
                                           End Sub)
                End Sub)
        Assert.Equal("VENTANA", Db.Scalar("select descripcion from zonas where cuenta_mst = 'T15B' and num_part = '001' and zona = '002'"))
        Assert.Equal("GERENTE|1234", Db.Scalar("select concat(nombre, '|', clave) from usuarios where cuenta_mst = 'T15B' and num_part = '001' and usr = '005'"))
        Assert.Equal("HERMANO", Db.Scalar("select nombre from emergentes where cuenta_mst = 'T15B' and numero = '0993333333'"))
    End Sub

    <Fact>
    Public Sub OpensTheClientsScreens()
        Cuentas(Sub(op) CreaCuenta(op, "T15A", Sub(cl)
                                                    Abre(Of Tellatra.frm_img1)(cl, "FotosToolStripMenuItem_Click", Sub(f) Assert.Equal("T15A", Tellatra.My.MyProject.Forms.frm_client.Label1.Text))
                                                    Abre(Of Tellatra.frm_sms)(cl, "Button6_Click", Sub(f) Assert.True(f.Visible))
                                                    Abre(Of Tellatra.frm_correos)(cl, "Button7_Click", Sub(f) Assert.True(f.Visible))
                                                    Abre(Of Tellatra.frm_whats)(cl, "Button10_Click", Sub(f) Assert.True(f.Visible))
                                                    cl.ComboBox3.Text = "001"
                                                    Abre(Of Tellatra.frm_dat_ev)(cl, "Button11_Click", Sub(f) Assert.Contains("T15A", f.Text))
                                                End Sub))
        ' frm_img1 keeps the account's photo row in db_img.imagenes.
        Assert.Equal("1", Db.Scalar("select count(*) from imagenes where cuenta_mst = 'T15A'", "db_img"))
    End Sub

    ' Opens frm_aplicar_horarios through the opener, ticks T15B's partition and leaves with Salir, answering Yes.
    Private Shared Sub AplicaT15B(opener As Object, handler As String)
        Abre(Of Tellatra.frm_aplicar_horarios)(opener, handler, Sub(ap)
                                                                   ap.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T15B").Checked = True
                                                                   Pregunta(Sub() Pulsa(ap, "SalirToolStripMenuItem_Click"), "Yes")
                                                               End Sub)
    End Sub

    <Fact>
    Public Sub KeepsUsersAndEmergencyNumbersOfTheAccount()
        Cuentas(Sub(op) CreaCuenta(op, "T15A", Sub(cl)
                                                    Abre(Of Tellatra.frm_usr)(cl, "Button2_Click", Sub(u)
                                                                                                        u.ComboBox1.Text = "001"
                                                                                                        Pulsa(u, "Button1_Click")
                                                                                                        u.TextBox1.Text = "USUARIO T15"
                                                                                                        u.TextBox3.Text = "0991111111"
                                                                                                        Pulsa(u, "Button1_Click")
                                                                                                    End Sub)
                                                    Abre(Of Tellatra.frm_emergentes)(cl, "Button12_Click", Sub(em)
                                                                                                                em.TextBox1.Text = "0992222222"
                                                                                                                Pulsa(em, "Button1_Click")
                                                                                                                em.TextBox2.Text = "VECINO"
                                                                                                                em.ComboBox1.Text = "1"
                                                                                                                Pulsa(em, "Button1_Click")
                                                                                                                Assert.Equal(1, em.ListView1.Items.Count)
                                                                                                            End Sub)
                                                End Sub))
        ' An empty name saves nothing; the filled one is stored with the partition's names.
        Assert.Equal("USUARIO T15|0991111111|OFICINA|CLIENTE T15A", Db.Scalar("select group_concat(concat(nombre, '|', telefono1, '|', particion, '|', nom_cuenta)) from usuarios where cuenta_mst = 'T15A' and num_part = '001' and usr = '001'"))
        Assert.Equal("VECINO|1", Db.Scalar("select group_concat(concat(nombre, '|', prioridad)) from emergentes where cuenta_mst = 'T15A' and numero = '0992222222'"))
    End Sub
End Class
