Imports System.ServiceProcess
Imports System.Windows.Forms

' A GPRS baton end to end: the operator sets it up in 012 (frm_batones and its mail and Telegram contact screens), the
' tag is given to account TB81 as frm_aplicar_horarios writes it, 005 writes the baton's SkyPatrol report into
' receiber_serial under that account, and 001 ("Tellatra Eventos") queues the notices to the tag's contacts and to
' the account's group.
Public Class BatonNoticesTests
    Implements IDisposable

    Public Sub New()
        Prepara()
        Cierra.Clear()
        Limpia()
        Db.Exec("insert into particiones (cuenta_mst,num_part,nom_cuenta,particion,tabla) values ('TB81','001','TB8 CLIENTE','TB8 RONDA','TB8')")
        Db.Exec("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,procedimiento,autotest,entrada,salida,nin_tra,no_busca_zona) values ('TB8','PRUEBA','pi()','PANICO DE BASTON','TB8 PANICO',1,'','False','False','False','False','False')")
        Db.Exec("insert into tipos (nombre) values ('TB8 PANICO')")
        ' Account TB81 is in group TB8 GRUPO, whose mail contact takes TB8 PANICO events.
        Db.Exec("insert into grupos (nombre) values ('TB8 GRUPO')")
        Db.Exec("insert into grupos1 (id_grupo, cuenta_mst) select id, 'TB81' from grupos where nombre = 'TB8 GRUPO'")
        Db.Exec("insert into correos_group_conf (grupo, mail) values ('TB8 GRUPO', 'grupo.tb8@example.com')")
        Db.Exec("insert into correos_group_tipo (grupo, tipo, id_mail) select 'TB8 GRUPO', 'TB8 PANICO', id from correos_group_conf where grupo = 'TB8 GRUPO'")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Limpia()
    End Sub

    Private Shared Sub Limpia()
        Db.Exec("delete from tag_gprs where tag like 'TB8%'")
        For Each t In {"correos_tag_gprs_conf", "correos_tag_gprs_tipo", "whats_msj_tag_gprs_conf", "whats_msj_tag_gprs_tipo"}
            Db.Exec("delete from " & t & " where tag like 'TB8%'")
        Next
        For Each t In {"correos", "whats_msj"}
            Db.Exec("delete from " & t & " where cuenta = 'TB81'")
        Next
        For Each t In {"particiones", "temporales", "hist_cuentas", "gps_reg", "autotest"}
            Db.Exec("delete from " & t & " where cuenta_mst = 'TB81'")
        Next
        Db.Exec("delete from tabla where tabla = 'TB8'")
        Db.Exec("delete from grupos1 where cuenta_mst = 'TB81'")
        For Each t In {"grupos where nombre", "correos_group_conf where grupo", "correos_group_tipo where grupo"}
            Db.Exec("delete from " & t & " = 'TB8 GRUPO'")
        Next
        Db.Exec("delete from tipos where nombre = 'TB8 PANICO'")
        Db.Exec("delete from receiber_serial where trama like '%#TB81|%'")
    End Sub

    ' In a contact screen: the contact is saved, chosen, and the event type ticked for it.
    Private Shared Sub Contacto(c As Form, lista1 As ListView, lista2 As ListView)
        Llama(c, "Button1_Click", c, EventArgs.Empty)
        lista1.FocusedItem = lista1.Items(0)
        lista1.Items(0).Selected = True
        Dim tipo = lista2.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "TB8 PANICO").Index
        Llama(c, "ListView2_ItemCheck", lista2, New ItemCheckEventArgs(tipo, CheckState.Checked, CheckState.Unchecked))
    End Sub

    <Fact>
    Public Sub BatonReportQueuesTheNoticesOfTheContactsSetUpInItsScreens()
        Modal(Of Tellatra.frm_batones)(Monitor, "BastonesGPRSEBSToolStripMenuItem_Click", Sub(b)
                                                                                          b.TextBox1.Text = "TB8TAG"
                                                                                          b.TextBox2.Text = "TB8 BASTON"
                                                                                          Llama(b, "Button1_Click", b, EventArgs.Empty)
                                                                                      End Sub)
        Db.Exec("update tag_gprs set cuenta_mst = 'TB81',num_part = '001' where tag = 'TB8TAG'")
        Modal(Of Tellatra.frm_batones)(Monitor, "BastonesGPRSEBSToolStripMenuItem_Click", Sub(b)
                                                                                          Dim fila = b.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "TB8TAG")
                                                                                          fila.Selected = True
                                                                                          b.ListView1.FocusedItem = fila
                                                                                          Modal(Of Tellatra.frm_correos_tag_gprs)(b, "Button18_Click", Sub(c)
                                                                                                                                                          c.TextBox1.Text = "tb8@example.com"
                                                                                                                                                          Contacto(c, c.ListView1, c.ListView2)
                                                                                                                                                      End Sub)
                                                                                          Modal(Of Tellatra.frm_whats_tag_gprs)(b, "Button4_Click", Sub(c)
                                                                                                                                                       c.TextBox1.Text = "0999008008"
                                                                                                                                                       c.RadioButton1.Checked = True
                                                                                                                                                       Contacto(c, c.ListView1, c.ListView2)
                                                                                                                                                   End Sub)
                                                                                      End Sub)
        Db.Exec("update control_servicios set evento_rcb_ser = 'False'")
        Dim eventos As New ServiceController("Tellatra Eventos")
        eventos.Start()
        Try
            Assert.True(Db.WaitFor(Function() Db.Scalar("select evento_rcb_ser from control_servicios") = "True", 90))
            Db.Exec("insert into receiber_serial (trama,tipo,canal,replica) values (concat('S011[#TB81|Nda" & Format(Now, "dd-MM-yy") & "ti" & Format(Now, "HH:mm:ss") &
                    "(" & Format(Now, "yyyyMMdd") & " " & Format(Now, "dd/MM/yyyy") & " 10.480600 -66.903600)/pi001]',char(20)),'9','SKY','False')")
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from correos where cuenta = 'TB81' and mail = 'tb8@example.com' and tipo = 'TB8 PANICO'") <> "0", 20), "no mail queued")
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from whats_msj where cuenta = 'TB81' and num_sms1 = '0999008008' and service = 'Telegram'") <> "0", 20), "no Telegram message queued")
            Assert.True(Db.WaitFor(Function() Db.Scalar("select count(*) from correos where cuenta = 'TB81' and mail = 'grupo.tb8@example.com'") <> "0", 20), "no mail queued to the group")
        Finally
            eventos.Stop()
        End Try
    End Sub
End Class
