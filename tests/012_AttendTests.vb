Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

' 012 Tellatra, attending an alarm in frm_events, behind the licence check (the tests run what frmpass_Load does
' after it, then log in): the operator double-clicks an event in the monitor, frm_events opens modally, and the
' tests press its keys and buttons while it is open. One thread with a message loop holds the default forms;
' message boxes are answered OK.
Public Class AttendTests
    Implements IDisposable

    Public Sub New()
        Db.Exec("delete from operador where indice = 918")
        Db.Exec("insert into operador (indice, nombre, pasword, a, b, c, d, e, f, g, h) values (918, 'T18 OPERADOR', 'CLAVE18', 'False', 'True', 'True', 'True', 'True', 'True', 'True', 'False')")
        Prepara()
        Cierra.Clear()
        If Not Lee(Function() Monitor.Visible AndAlso Monitor.Label4.Text = "918") Then Entra("918", "CLAVE18")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The windows a test left open close from the top down (the camera list shows itself again once).
        For pasada As Integer = 1 To 3
            En(Sub()
                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso {"Frm_lst_IP", "frm_coment", "Frm_web2"}.Contains(x.GetType().Name)).ToList()
                       f.Close()
                   Next
               End Sub)
        Next
        En(Sub()
               If Eventos.Visible Then Eventos.Close()
           End Sub)
        Db.Exec("delete from operador where indice = 918")
        Db.Exec("delete from temporales where cuenta_mst like 'T18%'")
        Db.Exec("delete from temporales_bkp where cuenta_mst like 'T18%'")
        Db.Exec("delete from clacificar where nombre like 'T18%'")
        Db.Exec("delete from comentarios where comentario1 like 'T18%'")
        Db.Exec("delete from camaraIP where cuenta_mst = 'T18A'")
        Db.Exec("drop table if exists t_T18Ahistoria", "hst_Tellatra")
        If Db.Scalar("select count(*) from information_schema.tables where table_schema = 'bit_Tellatra' and table_name = 'historia'") = "1" Then
            Db.Exec("delete from historia where cuenta_mst = 'T18A'", "bit_Tellatra")
        End If
    End Sub

    Private Shared ReadOnly Property Eventos As Tellatra.frm_events
        Get
            Return Tellatra.My.MyProject.Forms.frm_events
        End Get
    End Property

    Private Shared Function Evento(tipo As String, prioridad As String, codigo As String, Optional estado As String = "") As String
        Db.Exec("insert into temporales (fecha, hora, cuenta_mst, nom_cuenta, particion, num_part, tipo, prioridad, codigo, descripcion, color, receptor, linea, estado) values ('18/12/2025', '10:00:00', 'T18A', 'CLIENTE T18A', 'OFICINA', '001', '" & tipo & "', '" & prioridad & "', '" & codigo & "', 'EVENTO " & codigo & "', '0', '1', '1', '" & estado & "')")
        Return Db.Scalar("select max(indice) from temporales where cuenta_mst = 'T18A'")
    End Function

    ' The operator double-clicks the event in the monitor's list; frm_events opens modally (the call returns
    ' once it is on screen; what the tests send next runs inside its message loop).
    Private Shared Sub Abre(indice As String)
        En(Sub() Tellatra.delegates_agrega_lv.agrega_lv.apendtext(Monitor, Monitor.ListView1, 1))
        Ui.BeginInvoke(Sub()
                           Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
                           Monitor.ListView1.FocusedItem = Monitor.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(9).Text = indice)
                           Llama(Monitor, "ListView1_DoubleClick", Monitor.ListView1, EventArgs.Empty)
                       End Sub)
        Assert.True(Db.WaitFor(Function() Lee(Function() Eventos.Visible), 20))
    End Sub

    Private Shared Sub Tecla(tecla As Keys)
        En(Sub() Llama(Eventos, "frm_events_KeyDown", Eventos, New KeyEventArgs(tecla)))
    End Sub

    <Fact>
    Public Sub AttendedF10WritesTheHistoryWithClassificationAndCommentAndDropsTheBackup()
        Db.Exec("insert into clacificar (nombre) values ('T18 FALSA ALARMA')")
        Dim indice As String = Evento("T18 ROBO", "1", "E130")
        Abre(indice)
        Assert.Equal("1", Db.Scalar("select count(*) from temporales_bkp where indice = " & indice))

        ' A priority 1 event needs a comment: F10 without one leaves the event open.
        Tecla(Keys.F10)
        Assert.True(Lee(Function() Eventos.Visible))
        Assert.Equal("1", Db.Scalar("select count(*) from temporales_bkp where indice = " & indice))

        En(Sub()
               Eventos.ComboBox2.Text = "T18 FALSA ALARMA"
               Eventos.TextBox1.Text = "T18 VERIFICADO CON EL CLIENTE"
               Eventos.CheckBox1.Checked = True
           End Sub)
        Tecla(Keys.F10)
        Assert.False(Lee(Function() Eventos.Visible))
        Assert.Equal("T18 FALSA ALARMA", Db.Scalar("select clacificar from t_T18Ahistoria where codigo = 'E130' and comentario like '%T18 VERIFICADO CON EL CLIENTE'", "hst_Tellatra"))
        Assert.Equal("1", Db.Scalar("select count(*) from historia where cuenta_mst = 'T18A' and codigo = 'E130' and comentario like '%T18 VERIFICADO CON EL CLIENTE' and opr = 'T18 OPERADOR'", "bit_Tellatra"))
        Assert.Equal("0", Db.Scalar("select count(*) from temporales_bkp where indice = " & indice))
        Assert.Equal("0", Db.Scalar("select count(*) from temporales where cuenta_mst = 'T18A'"))
    End Sub

    <Fact>
    Public Sub PendingF11PutsTheEventBackWithPriority9AndItsComment()
        Dim indice As String = Evento("T18 ROBO", "2", "E131")
        Abre(indice)
        En(Sub() Eventos.TextBox1.Text = "T18 LLAMAR MAS TARDE")
        Tecla(Keys.F11)
        Assert.False(Lee(Function() Eventos.Visible))
        Assert.Equal("9 E131 T18 LLAMAR MAS TARDE 2 Sin Clasificar", Db.Scalar("select concat(prioridad, ' ', codigo, ' ', comentario, ' ', com, ' ', clacificar) from temporales where cuenta_mst = 'T18A'"))
        Assert.Equal("0", Db.Scalar("select count(*) from temporales_bkp where indice = " & indice))
        Assert.Equal("0", Db.Scalar("select count(*) from information_schema.tables where table_schema = 'hst_Tellatra' and lower(table_name) = 't_t18ahistoria'"))
    End Sub

    <Fact>
    Public Sub OpeningLinksThePartitionsPendingEventsIntoTheHistory()
        Dim indice As String = Evento("T18 APERTURA", "5", "O401", "O")
        Evento("T18 FALLA", "3", "E301")
        Evento("T18 ROBO", "9", "E132")
        Abre(indice)
        Assert.True(Lee(Function() Eventos.Button13.Enabled))
        En(Sub()
               Eventos.TextBox1.Text = "T18 APERTURA NORMAL"
               Llama(Eventos, "Button13_Click", Eventos.Button13, EventArgs.Empty)
           End Sub)
        Assert.Equal("1", Db.Scalar("select count(*) from t_T18Ahistoria where codigo = 'E301' and clacificar = 'Sin Clasificar' and comentario like '%T18 APERTURA NORMAL - %Enlace Apertura%'", "hst_Tellatra"))
        Assert.Equal("E132", Db.Scalar("select group_concat(codigo) from temporales where cuenta_mst = 'T18A'"))
    End Sub

    ' F4 opens the stock comments; the one picked is spell-checked with F7 (Word) and appended to the event's comment.
    <Fact>
    Public Sub StockCommentIsSpellCheckedAndAppendedToTheEventsComment()
        Db.Exec("insert into comentarios (comentario1, estacion) values ('T18 PATRULLA ENVIADA', '0')")
        Dim indice As String = Evento("T18 ROBO", "3", "E133")
        Abre(indice)
        En(Sub() Eventos.TextBox1.Text = "T18 PRIMERA NOTA")
        Ui.BeginInvoke(Sub() Llama(Eventos, "frm_events_KeyDown", Eventos, New KeyEventArgs(Keys.F4)))
        Dim comentarios = Lee(Function() Tellatra.My.MyProject.Forms.frm_coment)
        Assert.True(Db.WaitFor(Function() Lee(Function() comentarios.Visible), 10))
        Dim avisos_antes As Integer = Avisos
        En(Sub()
               Dim item = comentarios.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T18 PATRULLA ENVIADA")
               comentarios.ListView1.FocusedItem = item
               Llama(comentarios, "ListView1_DoubleClick", comentarios.ListView1, EventArgs.Empty)
               Llama(comentarios, "TextBox1_KeyDown", comentarios.TextBox1, New KeyEventArgs(Keys.F7))
           End Sub)
        Assert.Equal(avisos_antes, Avisos)
        Assert.Equal("T18 PATRULLA ENVIADA", Lee(Function() comentarios.TextBox1.Text))
        En(Sub() Llama(comentarios, "Button1_Click", comentarios.Button1, EventArgs.Empty))
        Assert.False(Lee(Function() comentarios.Visible))
        Assert.Matches("^T18 PRIMERA NOTA\r\n\d\d:\d\d:\d\d - T18 PATRULLA ENVIADA$", Lee(Function() Eventos.TextBox1.Text))
    End Sub

    ' The camera button lists the account's cameras; a double-click plays a VLC camera in Frm_web2.
    <Fact>
    Public Sub CameraListOpensTheVlcViewerOfTheChosenCamera()
        Db.Exec("insert into camaraIP (cuenta_mst, direccion_IP, chrome, vlc_player, usuario, password, grabador, area, zona) values ('T18A', 'rtsp://127.0.0.1:8554/t18', 'False', 'True', '', '', 'False', 'T18 PATIO', '')")
        Dim indice As String = Evento("T18 ROBO", "3", "E134")
        Abre(indice)
        Ui.BeginInvoke(Sub() Llama(Eventos, "Button10_Click", Eventos.Button10, EventArgs.Empty))
        Assert.True(Db.WaitFor(Function() Lee(Function() Tellatra.My.MyProject.Forms.Frm_lst_IP.Visible), 10))
        Dim visor As String = Lee(Function()
                                      Dim lista = Tellatra.My.MyProject.Forms.Frm_lst_IP
                                      Dim item = lista.ListView1.Items.Cast(Of ListViewItem).Single()
                                      If item.SubItems(1).Text <> "T18 PATIO" Then Return "list: " & item.SubItems(1).Text
                                      item.Selected = True
                                      lista.ListView1.FocusedItem = item
                                      Llama(lista, "ListView1_DoubleClick", lista.ListView1, EventArgs.Empty)
                                      Dim web2 = Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "Frm_web2")
                                      Dim vlc = CType(web2.Controls.Find("AxVLCPlugin21", True)(0), AxAXVLC.AxVLCPlugin2)
                                      Return web2.Text & " | " & vlc.playlist.items.current & " " & vlc.playlist.isPlaying
                                  End Function)
        Assert.Equal("CUENTA = T18A - CLIENTE = CLIENTE T18A - T18 PATIO | rtsp://127.0.0.1:8554/t18 True", visor)
    End Sub

    ' A click on the contact's number dials it: through TAPI, or through JustRemotePhone when `telefono` says so.
    <Fact>
    Public Sub ClickingAContactsNumberDialsItByTapiOrJustRemotePhone()
        Dim tapi As String = IO.Path.Combine(IO.Path.GetTempPath(), "TAPI3.log")
        Dim remoto As String = IO.Path.Combine(IO.Path.GetTempPath(), "JustRemotePhone.log")
        Dim indice As String = Evento("T18 ROBO", "3", "E135")
        Abre(indice)
        Dim telefono As Boolean = Tellatra.Module1.telefono
        Try
            Tellatra.Module1.telefono = False
            En(Sub()
                   Eventos.Label14.Text = "0991800018"
                   Llama(Eventos, "Label14_Click", Eventos.Label14, EventArgs.Empty)
               End Sub)
            Assert.EndsWith("0991800018" & vbTab & "Tellatra" & vbTab & "Tellatra" & vbTab & "Marcado Asistido por Operador" & Environment.NewLine, IO.File.ReadAllText(tapi))
            Tellatra.Module1.telefono = True
            En(Sub()
                   Eventos.Label15.Text = "0991800028"
                   Llama(Eventos, "Label15_Click", Eventos.Label15, EventArgs.Empty)
               End Sub)
            Assert.EndsWith("Call 0991800028" & Environment.NewLine, IO.File.ReadAllText(remoto))
        Finally
            Tellatra.Module1.telefono = telefono
        End Try
    End Sub
End Class
