Imports System.Windows.Forms

' 012 Tellatra, guard control (Frm_Vig_Registros and the screens of its menus) and the GPRS patrol tags (frm_batones and
' its contact screens), behind the licence check: what frmpass_Load runs after it, then each screen opened through its
' opener's own handler and worked through its own handlers, on the rows of account T19G.
Public Class GuardsTests
    Implements IDisposable

    Private Const Cliente As String = "T19G CLIENTE - T19G"

    Public Sub New()
        Prepara()
        Cierra.Clear()
        Limpia()
        Db.Exec("insert into cliente (cuenta, nombre) values ('T19G', 'T19G CLIENTE')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        En(Sub()
               For Each f In Application.OpenForms.OfType(Of Tellatra.Frm_Vig_Registros).ToList()
                   f.Close()
               Next
           End Sub)
        Limpia()
    End Sub

    Private Shared Sub Limpia()
        Db.Exec("delete from cliente where cuenta = 'T19G'")
        Db.Exec("delete from disp_gps where id_disp = '19019'")
        Db.Exec("delete from tag_gprs where tag like 'T19G%'")
        For Each t In {"correos", "sms_msj", "whats_msj"}
            Db.Exec("delete from " & t & "_tag_gprs_conf where tag like 'T19G%'")
        Next
        For Each t In {"siglas", "turnos", "puestos", "ingreso", "registros", "no_ingreso", "no_reportes", "registros_repo", "control_ingreso", "control_reportes", "vigilantes"}
            Db.Exec("delete from " & t & " where cuenta_mst = 'T19G'", "vigilancia")
        Next
        Db.Exec("delete from empresa where nombre_emp like 'T19G%'", "vigilancia")
    End Sub

    ' The operator opens "Control de Vigilancia" from the monitor's menu (a window that is shown, not modal).
    Private Shared Function Vigilancia() As Tellatra.Frm_Vig_Registros
        En(Sub() Llama(Monitor, "ControlVigilanciaToolStripMenuItem_Click", Monitor, EventArgs.Empty))
        Return Lee(Function() Application.OpenForms.OfType(Of Tellatra.Frm_Vig_Registros).First())
    End Function

    Private Shared Sub Turno_y_puesto()
        Db.Exec("insert into turnos (cuenta_mst, cliente, turno) values ('T19G', 'T19G NOMBRE ANTERIOR - T19G', 'T19G DIA')", "vigilancia")
        Db.Exec("insert into puestos (cuenta_mst, cliente, puesto) values ('T19G', 'T19G NOMBRE ANTERIOR - T19G', 'T19G PUERTA')", "vigilancia")
    End Sub

    Private Shared Function Empresa() As String
        Db.Exec("insert into empresa (nombre_emp, estacion) values ('T19G EMPRESA', '0')", "vigilancia")
        Return "T19G EMPRESA - " & Db.Scalar("select id from empresa where nombre_emp = 'T19G EMPRESA'", "vigilancia")
    End Function

    <Fact>
    Public Sub CheckInWritesTheArrivalListsItAndClearsTheMissedShift()
        Turno_y_puesto()
        Db.Exec("insert into vigilantes (nombre_vig, nominativo, empresa, cuenta_mst) values ('T19G GUARDIA', 'T19GN', 'T19G EMPRESA - 1', 'T19G')", "vigilancia")
        Db.Exec("insert into no_ingreso (cuenta_mst, cliente, turno, puesto) values ('T19G', '" & Cliente & "', 'T19G DIA', 'T19G PUERTA')", "vigilancia")
        Dim f = Vigilancia()
        En(Sub()
               ' The shifts and posts offered are those of the account, whatever client name they were saved under.
               f.ComboBox1.SelectedItem = Cliente
               f.ComboBox3.SelectedItem = "T19G DIA"
               f.ComboBox6.SelectedItem = "T19G PUERTA"
               f.ComboBox5.SelectedItem = "T19GN"
               Llama(f, "Button1_Click", f, EventArgs.Empty)
           End Sub)
        Assert.Equal("T19G GUARDIA T19G EMPRESA - 1 T19G DIA T19G PUERTA INGRESO_TURNO", Db.Scalar("select concat(vigilante, ' ', empresa, ' ', turno, ' ', puestos, ' ', evento) from ingreso where cuenta_mst = 'T19G'", "vigilancia"))
        Assert.Equal("1", Db.Scalar("select count(*) from registros where cuenta_mst = 'T19G' and vigilante = 'T19G GUARDIA'", "vigilancia"))
        Assert.Equal("0", Db.Scalar("select count(*) from no_ingreso where cuenta_mst = 'T19G'", "vigilancia"))
        ' The screen's refresh thread lists the arrival.
        Assert.True(Db.WaitFor(Function() Lee(Function() f.ListView1.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = Cliente)), 15))
    End Sub

    <Fact>
    Public Sub CheckInWithoutAPostWritesNothing()
        Turno_y_puesto()
        Db.Exec("insert into vigilantes (nombre_vig, nominativo, cuenta_mst) values ('T19G GUARDIA', 'T19GN', 'T19G')", "vigilancia")
        Dim f = Vigilancia()
        Dim antes As Integer = Avisos
        En(Sub()
               f.ComboBox1.SelectedItem = Cliente
               f.ComboBox3.SelectedItem = "T19G DIA"
               f.ComboBox5.SelectedItem = "T19GN"
               Llama(f, "Button1_Click", f, EventArgs.Empty)
           End Sub)
        Assert.True(Db.WaitFor(Function() Avisos > antes, 5))
        Assert.Equal("0", Db.Scalar("select count(*) from registros where cuenta_mst = 'T19G'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub MissedPatrolReportIsRegisteredByTheOperator()
        Db.Exec("insert into no_reportes (cuenta_mst, cliente, empresa, puesto, intervalo) values ('T19G', '" & Cliente & "', 'T19G EMPRESA - 1', 'T19G RONDA', '01:00:00')", "vigilancia")
        Dim f = Vigilancia()
        En(Sub() f.ComboBox1.SelectedItem = Cliente)
        Assert.True(Db.WaitFor(Function() Lee(Function() f.ListView3.Items.Count = 1), 15))
        En(Sub()
               f.ListView3.Items(0).Selected = True
               f.ListView3.FocusedItem = f.ListView3.Items(0)
               Llama(f, "ContextMenuStrip1_ItemClicked", f.ContextMenuStrip1, New ToolStripItemClickedEventArgs(New ToolStripMenuItem("Registrar")))
           End Sub)
        Assert.Equal("T19G EMPRESA - 1 T19G RONDA", Db.Scalar("select concat(empresa, ' ', puesto) from registros_repo where cuenta_mst = 'T19G' and notas like 'Registro Manual%'", "vigilancia"))
        Assert.Equal("0", Db.Scalar("select count(*) from no_reportes where cuenta_mst = 'T19G'", "vigilancia"))
        Assert.True(Db.WaitFor(Function() Lee(Function() f.ListView3.Items.Count = 0), 15))
    End Sub

    <Fact>
    Public Sub ClosingTheGuardScreenEndsItsRefreshThread()
        Dim f = Vigilancia()
        Dim hilo = CType(GetType(Tellatra.Frm_Vig_Registros).GetField("thr_listview", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), Threading.Thread)
        Assert.True(hilo.IsAlive)
        En(Sub() f.Close())
        Assert.True(Db.WaitFor(Function() Not hilo.IsAlive, 10))
    End Sub

    <Fact>
    Public Sub SiglaScreenSavesTheCodeACheckInCanNameTheClientBy()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_Siglas)(f, "SiglasToolStripMenuItem_Click", Sub(s)
                                                                            s.ComboBox1.SelectedItem = Cliente
                                                                            s.TextBox1.Text = "T19GS"
                                                                            Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                        End Sub)
        Assert.Equal(Cliente & " T19GS", Db.Scalar("select concat(cliente, ' ', sigla) from siglas where cuenta_mst = 'T19G'", "vigilancia"))
        Assert.Contains("T19GS", Lee(Function() f.ComboBox4.Items.Cast(Of String).ToList()))
    End Sub

    <Fact>
    Public Sub ShiftScreenSavesAShiftOfTheAccount()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_turnos)(f, "TurnosToolStripMenuItem_Click", Sub(s)
                                                                            s.ComboBox1.SelectedItem = Cliente
                                                                            s.TextBox1.Text = "T19G NOCHE"
                                                                            Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                        End Sub)
        Assert.Equal(Cliente & " T19G NOCHE", Db.Scalar("select concat(cliente, ' ', turno) from turnos where cuenta_mst = 'T19G'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub PostScreenSavesAPostOfTheAccount()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_puestos)(f, "PuestosToolStripMenuItem_Click", Sub(s)
                                                                              s.ComboBox1.SelectedItem = Cliente
                                                                              s.TextBox1.Text = "T19G GARITA"
                                                                              Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                          End Sub)
        Assert.Equal(Cliente & " T19G GARITA", Db.Scalar("select concat(cliente, ' ', puesto) from puestos where cuenta_mst = 'T19G'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub CompanyScreenSavesAGuardCompany()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_Vig_empresa)(f, "EmpresasToolStripMenuItem_Click", Sub(s)
                                                                                   s.TextBox1.Text = "T19G EMPRESA"
                                                                                   s.TextBox2.Text = "022019019"
                                                                                   s.TextBox3.Text = "t19g@example.com"
                                                                                   Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                               End Sub)
        Assert.Equal("022019019 t19g@example.com", Db.Scalar("select concat(telefonos, ' ', correo) from empresa where nombre_emp = 'T19G EMPRESA'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub GuardScreenSavesTheGuardAndItsPhoneAndListsItByCompany()
        Dim emp = Empresa()
        Dim f = Vigilancia()
        Dim listados As Integer = -1
        Modal(Of Tellatra.Frm_vigilantes)(f, "VigilantesToolStripMenuItem_Click", Sub(s)
                                                                                    s.TextBox1.Text = "T19G GUARDIA"
                                                                                    s.TextBox7.Text = "T19GN"
                                                                                    s.TextBox3.Text = "0999019019"
                                                                                    s.TextBox9.Text = "19019"
                                                                                    s.ComboBox4.SelectedItem = emp
                                                                                    s.ComboBox1.SelectedItem = Cliente
                                                                                    Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                                    s.ComboBox4.SelectedItem = emp
                                                                                    listados = s.ListView1.Items.Count
                                                                                End Sub)
        Assert.Equal(emp & " T19GN T19G CLIENTE", Db.Scalar("select concat(empresa, ' ', nominativo, ' ', nom_cuenta) from vigilantes where cuenta_mst = 'T19G'", "vigilancia"))
        Assert.Equal("0999019019 T19G GUARDIA", Db.Scalar("select concat(phone, ' ', name) from disp_gps where id_disp = '19019'"))
        Assert.Equal(1, listados)
        Assert.Contains("T19GN", Lee(Function() f.ComboBox5.Items.Cast(Of String).ToList()))
    End Sub

    <Fact>
    Public Sub CheckInScheduleOffersTheAccountsShiftsAndSavesTheRowTheControlServiceReads()
        Turno_y_puesto()
        Dim emp = Empresa()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_Vig_ctr)(f, "ToolStripMenuItem1_Click", Sub(s)
                                                                        s.ComboBox1.SelectedItem = Cliente
                                                                        s.ComboBox2.SelectedItem = "T19G DIA"
                                                                        s.ComboBox3.SelectedItem = "T19G PUERTA"
                                                                        s.ComboBox4.SelectedItem = emp
                                                                        s.DateTimePicker1.Value = New Date(2026, 1, 1, 7, 30, 0)
                                                                        s.CheckBox1.Checked = True
                                                                        Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                    End Sub)
        Assert.Equal("07:30:00 T19G DIA T19G PUERTA True False " & emp, Db.Scalar("select concat(hora, ' ', turno, ' ', puestos, ' ', lunes, ' ', martes, ' ', empresa) from control_ingreso where cuenta_mst = 'T19G'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub ReportScheduleOffersTheAccountsPostsAndSavesTheRowTheControlServiceReads()
        Turno_y_puesto()
        Dim emp = Empresa()
        Dim f = Vigilancia()
        Modal(Of Tellatra.Frm_vig_repo)(f, "ToolStripMenuItem2_Click", Sub(s)
                                                                         s.ComboBox1.SelectedItem = Cliente
                                                                         s.ComboBox2.SelectedItem = emp
                                                                         s.ComboBox3.SelectedItem = "T19G PUERTA"
                                                                         s.DateTimePicker1.Value = New Date(2026, 1, 1, 20, 0, 0)
                                                                         s.DateTimePicker2.Value = New Date(2026, 1, 1, 6, 0, 0)
                                                                         s.DateTimePicker3.Value = New Date(2026, 1, 1, 1, 0, 0)
                                                                         Llama(s, "Button1_Click", s, EventArgs.Empty)
                                                                     End Sub)
        Assert.Equal("20:00:00 06:00:00 01:00:00 T19G PUERTA", Db.Scalar("select concat(hora_ini, ' ', hora_fin, ' ', intervalo, ' ', puesto) from control_reportes where cuenta_mst = 'T19G'", "vigilancia"))
    End Sub

    <Fact>
    Public Sub BatonScreenSavesAGprsTag()
        Modal(Of Tellatra.frm_batones)(Monitor, "BastonesGPRSEBSToolStripMenuItem_Click", Sub(b)
                                                                                          b.TextBox1.Text = "T19GTAG"
                                                                                          b.TextBox2.Text = "T19G BASTON"
                                                                                          Llama(b, "Button1_Click", b, EventArgs.Empty)
                                                                                      End Sub)
        Assert.Equal("T19G BASTON", Db.Scalar("select nombre from tag_gprs where tag = 'T19GTAG'"))
    End Sub

    <Fact>
    Public Sub BatonScreenOpensTheTagsMailSmsAndTelegramContacts()
        Db.Exec("insert into tag_gprs (tag, nombre, cuenta_mst, num_part) values ('T19GTAG', 'T19G BASTON', '', '')")
        Modal(Of Tellatra.frm_batones)(Monitor, "BastonesGPRSEBSToolStripMenuItem_Click", Sub(b)
                                                                                          Dim fila = b.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "T19GTAG")
                                                                                          fila.Selected = True
                                                                                          b.ListView1.FocusedItem = fila
                                                                                          Modal(Of Tellatra.frm_correos_tag_gprs)(b, "Button18_Click", Sub(c)
                                                                                                                                                          c.TextBox1.Text = "t19g@example.com"
                                                                                                                                                          Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                                                                                      End Sub)
                                                                                          Modal(Of Tellatra.frm_sms_tag_gprs)(b, "Button3_Click", Sub(c)
                                                                                                                                                     c.TextBox1.Text = "0999019019"
                                                                                                                                                     c.RadioButton1.Checked = True
                                                                                                                                                     Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                                                                                 End Sub)
                                                                                          Modal(Of Tellatra.frm_whats_tag_gprs)(b, "Button4_Click", Sub(c)
                                                                                                                                                       c.TextBox1.Text = "0999019020"
                                                                                                                                                       c.RadioButton1.Checked = True
                                                                                                                                                       Llama(c, "Button1_Click", c, EventArgs.Empty)
                                                                                                                                                   End Sub)
                                                                                      End Sub)
        Assert.Equal("t19g@example.com", Db.Scalar("select mail from correos_tag_gprs_conf where tag = 'T19GTAG'"))
        Assert.Equal("0999019019 1", Db.Scalar("select concat(num_sms, ' ', puerto) from sms_msj_tag_gprs_conf where tag = 'T19GTAG'"))
        Assert.Equal("0999019020 True", Db.Scalar("select concat(num_sms, ' ', send_telegram) from whats_msj_tag_gprs_conf where tag = 'T19GTAG'"))
    End Sub
End Class
