' Runs a tray-icon front end that allows a single running instance, prepares the database, builds
' the notify icon's context menu and then writes a heartbeat row about once a minute. The
' constructor sets the es-ES culture and exits if another process with the same name is running.
' It then prepares the database and history tables, and only after carga_db succeeds does it call
' crear_menus and start verifica_conexion on its own thread. Each crear_menu_* routine builds one
' top-level ToolStripMenuItem, fills its drop-down with items such as Start, Stop and State, wires
' Click and drop-down events, and appends it to NotifyIcon1.ContextMenuStrip. The heartbeat loop
' and its restart routine share thread_conexion and the dbs connection with the rest of the form.
Imports System.ServiceProcess
Imports System.Globalization
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
  Inherits System.Windows.Forms.Form

  Dim serv_cn As ADODB.Connection
  ''' <summary>
  ''' Holds the heartbeat thread. incia_thread_conexion overwrites it on every restart, so it always
  ''' refers to the most recently started thread.
  ''' </summary>
  Private thread_conexion As Thread

  Dim mensaje_tmp As String
  Dim mensaje_tmp1 As String
  Dim mensaje_tmp2 As String
  Dim mensaje_tmp3 As String
  Dim mensaje_tmp4 As String
  Dim mensaje_tmp5 As String
  Dim mensaje_tmp_ebs As String
  Dim mensaje_tmp_sky As String

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Every crear_menu_* routine adds its items to this icon's ContextMenuStrip. That property must
  ''' already be assigned when crear_menus runs, or each Items.Add call fails on Nothing.
  ''' </summary>
  Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
  Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
  ' Tray menu items, created in code by crear_menus and the crear_menu_* routines.
  Dim menu_salir, menu_conf_web As ToolStripMenuItem
  Dim menu_control, menu_control_start, menu_control_stop, menu_control_status As ToolStripMenuItem
  Dim menu_receiber_gps, menu_receiber_gps_start, menu_receiber_gps_stop, menu_receiber_gps_status, menu_receiber_gps_ebs, menu_receiber_gps_ebs_status, menu_receiber_gps_ebs_start, menu_receiber_gps_sky, menu_receiber_gps_sky_status, menu_receiber_gps_sky_start, menu_receiber_gps_sky_AccTable As ToolStripMenuItem
  Dim menu_correo, menu_correo_start, menu_correo_stop, menu_correo_status, menu_correo_hst As ToolStripMenuItem
  Dim menu_telegram, menu_telegram_start, menu_telegram_stop, menu_telegram_status, menu_telegram_hst, menu_telegram_rec As ToolStripMenuItem
  Dim menu_receiber_start, menu_receiber_stop, menu_receiber_status, menu_receiber_serial As ToolStripMenuItem
  Dim menu_receiber_ip1, menu_receiber_ip1_status, menu_receiber_ip1_start, menu_receiber_ip1_mensaje, menu_receiber_ip1_revisar As ToolStripMenuItem
  Dim menu_receiber_ip2, menu_receiber_ip2_status, menu_receiber_ip2_start, menu_receiber_ip2_mensaje, menu_receiber_ip2_revisar As ToolStripMenuItem
  Dim menu_receiber_ip3, menu_receiber_ip3_status, menu_receiber_ip3_start, menu_receiber_ip3_mensaje, menu_receiber_ip3_revisar As ToolStripMenuItem
  Dim menu_receiber_risco, menu_receiber_risco_status, menu_receiber_risco_start, menu_receiber_risco_mensaje, menu_receiber_risco_revisar As ToolStripMenuItem
  Dim menu_receiber_sia, menu_receiber_sia_status, menu_receiber_sia_start, menu_receiber_sia_mensaje, menu_receiber_sia_revisar As ToolStripMenuItem
  Dim menu_receiber_netio, menu_receiber_netio_status, menu_receiber_netio_start, menu_receiber_netio_mensaje, menu_receiber_netio_revisar As ToolStripMenuItem
  Dim menu_receiber_ajax, menu_receiber_ajax_status, menu_receiber_ajax_start, menu_receiber_ajax_mensaje, menu_receiber_ajax_revisar As ToolStripMenuItem
  Dim menu_receiber_ademco_ip, menu_receiber_ademco_ip_status, menu_receiber_ademco_ip_start, menu_receiber_ademco_ip_mensaje, menu_receiber_ademco_ip_revisar As ToolStripMenuItem
  Dim menu_receiber_ademco_listen, menu_receiber_ademco_listen_status, menu_receiber_ademco_listen_start, menu_receiber_ademco_listen_mensaje, menu_receiber_ademco_listen_revisar As ToolStripMenuItem
  Dim menu_receiber_pm, menu_receiber_pm_status, menu_receiber_pm_start, menu_receiber_pm_mensaje, menu_receiber_pm_revisar As ToolStripMenuItem
  Dim menu_receiber_serial1, menu_receiber_serial1_status, menu_receiber_serial1_start, menu_receiber_serial1_mensaje, menu_receiber_serial1_revisar As ToolStripMenuItem
  Dim menu_receiber_serial2, menu_receiber_serial2_status, menu_receiber_serial2_start, menu_receiber_serial2_mensaje, menu_receiber_serial2_revisar As ToolStripMenuItem
  Dim menu_receiber_serial3, menu_receiber_serial3_status, menu_receiber_serial3_start, menu_receiber_serial3_mensaje, menu_receiber_serial3_revisar As ToolStripMenuItem
  Dim menu_receiber_serial4, menu_receiber_serial4_status, menu_receiber_serial4_start, menu_receiber_serial4_mensaje, menu_receiber_serial4_revisar As ToolStripMenuItem
  Dim menu_receiber_serial5, menu_receiber_serial5_status, menu_receiber_serial5_start, menu_receiber_serial5_mensaje, menu_receiber_serial5_revisar As ToolStripMenuItem
  Dim menu_receiber_serial6, menu_receiber_serial6_status, menu_receiber_serial6_start, menu_receiber_serial6_mensaje, menu_receiber_serial6_revisar As ToolStripMenuItem
  Dim menu_receiber_serial7, menu_receiber_serial7_status, menu_receiber_serial7_start, menu_receiber_serial7_mensaje, menu_receiber_serial7_revisar As ToolStripMenuItem
  Dim menu_receiber_serial8, menu_receiber_serial8_status, menu_receiber_serial8_start, menu_receiber_serial8_mensaje, menu_receiber_serial8_revisar As ToolStripMenuItem
  Dim menu_sms1_status, menu_sms2_status, menu_sms3_status, menu_sms4_status, menu_sms_Web1_status, menu_sms_Web2_status, menu_sms_start, menu_sms_stop, menu_sms_hst As ToolStripMenuItem


  ''' <summary>
  ''' Runs start-up in a fixed order: culture, designer controls, single-instance check, database
  ''' preparation, then menus and heartbeat. InitializeComponent runs before the menu routines,
  ''' which need NotifyIcon1.
  ''' </summary>
  Public Sub New()
    ' These set the culture that threads get when none is set for them, such as the heartbeat
    ' thread started below. Date and number formatting there follows es-ES.
    CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
    CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")
    ' La llamada a InitializeComponent() es necesaria para el diseñador.
    Dim proc() As Process
    InitializeComponent()
    ' The list includes this process itself, so more than one entry means another copy with the
    ' same process name is running. End then stops the process before any database work.
    proc = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
    If proc.Length > 1 Then
      ' Any idioma value other than "English", including an unset one, gets the Spanish text. The
      ' same test picks the captions throughout the menu routines.
      If idioma = "English" Then
        MsgBox("The application is already in use", MsgBoxStyle.Critical, "Error")
      Else
        MsgBox("La Aplicación ya está en uso", MsgBoxStyle.Critical, "Error")
      End If
      ' End then stops the process at once, so nothing after this block in New runs, and no
      ' connection has been created yet.
      Beep()
      End
    End If
    ' These run before the connection below is loaded, so the database they prepare exists by the
    ' time carga_db uses it.
    base_dat()  ' Creacion de la base de datos si ella no exista
    base_datver()


    ' dbs is the connection that verifica_conexion later inserts through from the heartbeat
    ' thread. It gets a fresh Connection object here, which carga_db receives together with the
    ' name "tellatra".
    dbs = New ADODB.Connection
    ' If this load fails, neither the menus nor the heartbeat thread are created.
    If carga_db(dbs, "tellatra") Then
      ' The history tables are created only when carga_hst_db succeeds. IF NOT EXISTS makes these
      ' statements harmless on every later start.
      If carga_hst_db("sms_msj_hst") Then
        ' These statements go through dbs1 rather than dbs. In each table, id is declared serial
        ' so the database numbers the rows itself, and fecha and hora keep the date and the time
        ' in separate columns.
        dbs1.Execute("CREATE TABLE if not exists sms_msj_hst (modem  VARCHAR(255)  NULL,fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
        dbs1.Execute("CREATE TABLE if not exists correos_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
        ' Unlike the other two history tables, mensaje here holds up to 500 characters.
        dbs1.Execute("CREATE TABLE if not exists whats_msj_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(500)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")

      End If
      ' The menus are built before the heartbeat thread starts.
      Call crear_menus()
      ' A new Thread is a foreground thread unless IsBackground is set, so this loop alone keeps
      ' the process alive.
      thread_conexion = New Thread(AddressOf verifica_conexion)
      thread_conexion.Start()
    End If
  End Sub

  ''' <summary>
  ''' Heartbeat loop for the worker thread: each cycle waits about 60 seconds and then inserts one
  ''' marker row through dbs. Only an exception leaves the loop. The catch then starts a replacement
  ''' thread through incia_thread_conexion and returns, so the heartbeat carries on in the new
  ''' thread while this one ends.
  ''' </summary>
  Private Sub verifica_conexion()
    Try
      ' The integer 1 converts to True, so the loop condition itself never stops the loop.
      Do While 1
        ' AddSeconds(delay) adds only about 0.0000116 seconds, so each cycle waits effectively 60
        ' seconds.
        Dim delay As Double = 1.1574074074074073E-05
        Dim some_seconds As Double = 60.0
        Dim TheStartTime As DateTime = Now()
        Dim TheStopTime As DateTime = TheStartTime.AddSeconds(delay).AddSeconds(some_seconds)
        ' This wait spins without sleeping. It compares against the system clock, so setting the
        ' clock back lengthens the wait.
        While Now <= TheStopTime
          Application.DoEvents()
        End While
        ' This inserts the heartbeat row into receiber_serial with trama '@', tipo '1' and canal
        ' 'IP1'. Any exception here or in the wait ends the loop.
        dbs.Execute("insert into receiber_serial (trama,tipo,canal) values ('@','" & 1 & "','IP1')")
      Loop
    Catch ex As Exception
      ' Err.Clear resets the Visual Basic Err object before the restart. The caught exception is
      ' not rethrown.
      Err.Clear()
      ' Example: if the insert keeps failing, for instance on a closed connection, each new thread
      ' waits its first 60 seconds, fails on the insert and starts the next one. Restarts then
      ' happen about once a minute, with one heartbeat thread alive at a time.
      Call incia_thread_conexion()
    End Try
  End Sub

  ''' <summary>
  ''' This replaces thread_conexion with a new heartbeat thread. If that start throws, it tries once
  ''' more; a second failure propagates to the caller.
  ''' </summary>
  Private Sub incia_thread_conexion()
    Try
      thread_conexion = New Thread(AddressOf verifica_conexion)
      thread_conexion.Start()
    Catch ex As Exception
      Err.Clear()
      ' The retry builds a new Thread object, because a Thread object cannot be started a second
      ' time.
      thread_conexion = New Thread(AddressOf verifica_conexion)
      thread_conexion.Start()
    End Try
  End Sub
  ''' <summary>
  ''' Adds the Exit item. Like every crear_menu_* routine it appends with Items.Add, so tray items
  ''' appear in the order in which crear_menus calls these routines.
  ''' </summary>
  Private Sub crear_menu_salir()
    menu_salir = New ToolStripMenuItem
    If idioma = "English" Then
      menu_salir.Text = "Exit"
    Else
      menu_salir.Text = "Salir"
    End If
    AddHandler menu_salir.Click, AddressOf salir_menu_click
    NotifyIcon1.ContextMenuStrip.Items.Add(menu_salir)
  End Sub
  ''' <summary>
  ''' Adds the Web_Conf item, whose click goes to web_conf_menu_click.
  ''' </summary>
  Private Sub crear_menu_web_conf()
    menu_conf_web = New ToolStripMenuItem
    If idioma = "English" Then
      ' Both languages use the same caption.
      menu_conf_web.Text = "Web_Conf"
    Else
      menu_conf_web.Text = "Web_Conf"
    End If
    AddHandler menu_conf_web.Click, AddressOf web_conf_menu_click
    NotifyIcon1.ContextMenuStrip.Items.Add(menu_conf_web)
  End Sub

  ''' <summary>
  ''' Builds the control service menu. It also shows the tray balloon and sets the icon's tooltip
  ''' text, so both of these depend on this routine being called.
  ''' </summary>
  Private Sub crear_menu_control()

    menu_control = New ToolStripMenuItem
    If idioma = "English" Then
      menu_control.Text = "Control Service Tellatra"
    Else
      menu_control.Text = "Servicio Control Tellatra"
    End If
    ' The timeout is in milliseconds, here 10 seconds. The balloon shows whenever the control menu
    ' is built.
    NotifyIcon1.ShowBalloonTip(10000)

    If idioma = "English" Then
      NotifyIcon1.Text = "Tellatra Services"
    Else
      NotifyIcon1.Text = "Servicios Tellatra"
    End If

    ' These handlers are attached to the menu_control object created above, so each build wires
    ' its own parent item.
    AddHandler menu_control.DropDownOpened, AddressOf menu_control_opnened
    AddHandler menu_control.DropDownClosed, AddressOf menu_control_closed

    ' Each sub-item is created and wired only while its field is unset. This keeps a repeated call
    ' from attaching a second Click handler to an existing item.
    If menu_control_start Is Nothing Then
      menu_control_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_control_start.Text = "Start"
      Else
        menu_control_start.Text = "Iniciar"
      End If
      menu_control.DropDownItems.Add(menu_control_start)
      AddHandler menu_control_start.Click, AddressOf start_control_click
    End If


    If menu_control_stop Is Nothing Then
      menu_control_stop = New ToolStripMenuItem
      If idioma = "English" Then
        menu_control_stop.Text = "Stop"
      Else
        menu_control_stop.Text = "Detener"
      End If
      menu_control.DropDownItems.Add(menu_control_stop)
      AddHandler menu_control_stop.Click, AddressOf stop_control_click
    End If

    ' The State item gets no Click handler.
    If menu_control_status Is Nothing Then
      menu_control_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_control_status.Text = "State"
      Else
        menu_control_status.Text = "Estado"
      End If
      ' On the first build the drop-down order follows the Add calls: Start, Stop, State.
      menu_control.DropDownItems.Add(menu_control_status)
    End If

    NotifyIcon1.ContextMenuStrip.Items.Add(menu_control)
  End Sub

  ''' <summary>
  ''' Builds the GPS menu: Start, Stop and State, then two nested sub-menus, EBS and SKY PATROL, in
  ''' that order. Each sub-menu holds State and Start, and SKY PATROL also holds Account Table. Only
  ''' Start, Stop, the two nested Start items and Account Table get Click handlers.
  ''' </summary>
  Private Sub crear_menu_receiber_gps()
    menu_receiber_gps = New ToolStripMenuItem
    ' This caption is the same in both languages.
    menu_receiber_gps.Text = "Receiber GPS"
    If menu_receiber_gps_start Is Nothing Then
      menu_receiber_gps_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_start.Text = "Start"
      Else
        menu_receiber_gps_start.Text = "Iniciar"
      End If
      menu_receiber_gps.DropDownItems.Add(menu_receiber_gps_start)
      AddHandler menu_receiber_gps_start.Click, AddressOf start_receiber_gps_click
    End If
    If menu_receiber_gps_stop Is Nothing Then
      menu_receiber_gps_stop = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_stop.Text = "Stop"
      Else
        menu_receiber_gps_stop.Text = "Detener"
      End If
      menu_receiber_gps.DropDownItems.Add(menu_receiber_gps_stop)
      AddHandler menu_receiber_gps_stop.Click, AddressOf stop_receiber_gps_click
    End If
    If menu_receiber_gps_status Is Nothing Then
      menu_receiber_gps_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_status.Text = "State"
      Else
        menu_receiber_gps_status.Text = "Estado"
      End If
      menu_receiber_gps.DropDownItems.Add(menu_receiber_gps_status)
    End If

    '==========================================  EBS 20240203
    If menu_receiber_gps_ebs Is Nothing Then
      ' The EBS sub-menu caption is the same in both languages.
      menu_receiber_gps_ebs = New ToolStripMenuItem
      menu_receiber_gps_ebs.Text = "Receiber GPS EBS"
      menu_receiber_gps.DropDownItems.Add(menu_receiber_gps_ebs)
    End If
    ' Inside EBS, State is added before Start, the reverse of the outer menus, so it appears
    ' first.
    If menu_receiber_gps_ebs_status Is Nothing Then
      menu_receiber_gps_ebs_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_ebs_status.Text = "State"
      Else
        menu_receiber_gps_ebs_status.Text = "Estado"
      End If
      menu_receiber_gps_ebs.DropDownItems.Add(menu_receiber_gps_ebs_status)
    End If
    If menu_receiber_gps_ebs_start Is Nothing Then
      menu_receiber_gps_ebs_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_ebs_start.Text = "Start"
      Else
        menu_receiber_gps_ebs_start.Text = "Iniciar"
      End If
      menu_receiber_gps_ebs.DropDownItems.Add(menu_receiber_gps_ebs_start)
      AddHandler menu_receiber_gps_ebs_start.Click, AddressOf start_receiber_gps_ebs_click
    End If

    '==========================================  SKY PATROL TARAGER Y SPLITER 20240608
    If menu_receiber_gps_sky Is Nothing Then
      ' As with EBS, the SKY PATROL caption is not localized, and the sub-menu gets State, then
      ' Start, then Account Table.
      menu_receiber_gps_sky = New ToolStripMenuItem
      menu_receiber_gps_sky.Text = "Receiber GPS SKY PATROL"
      menu_receiber_gps.DropDownItems.Add(menu_receiber_gps_sky)
    End If
    If menu_receiber_gps_sky_status Is Nothing Then
      menu_receiber_gps_sky_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_sky_status.Text = "State"
      Else
        menu_receiber_gps_sky_status.Text = "Estado"
      End If
      menu_receiber_gps_sky.DropDownItems.Add(menu_receiber_gps_sky_status)
    End If

    If menu_receiber_gps_sky_start Is Nothing Then
      menu_receiber_gps_sky_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_sky_start.Text = "Start"
      Else
        menu_receiber_gps_sky_start.Text = "Iniciar"
      End If
      menu_receiber_gps_sky.DropDownItems.Add(menu_receiber_gps_sky_start)
      AddHandler menu_receiber_gps_sky_start.Click, AddressOf start_receiber_gps_sky_click
    End If

    ' Only the SKY PATROL sub-menu has an Account Table entry.
    If menu_receiber_gps_sky_AccTable Is Nothing Then
      menu_receiber_gps_sky_AccTable = New ToolStripMenuItem
      If idioma = "English" Then
        menu_receiber_gps_sky_AccTable.Text = "Account Table"
      Else
        menu_receiber_gps_sky_AccTable.Text = "Table de Cuentas"
      End If
      menu_receiber_gps_sky.DropDownItems.Add(menu_receiber_gps_sky_AccTable)
      AddHandler menu_receiber_gps_sky_AccTable.Click, AddressOf AccTable_receiber_gps_sky_click
    End If

    ' The parent GPS menu handles only DropDownOpened. The EBS and SKY PATROL sub-menus handle
    ' both opening and closing.
    AddHandler menu_receiber_gps.DropDownOpened, AddressOf menu_receiber_gps_opened
    ' These AddHandler calls need the EBS and SKY PATROL items that the guarded blocks above
    ' create. If they were moved before those blocks, the first call would apply them to Nothing
    ' and throw.
    AddHandler menu_receiber_gps_ebs.DropDownOpened, AddressOf menu_receiber_gps_ebs_opened
    AddHandler menu_receiber_gps_ebs.DropDownClosed, AddressOf menu_receiber_gps_ebs_closed

    AddHandler menu_receiber_gps_sky.DropDownOpened, AddressOf menu_receiber_gps_sky_opened
    AddHandler menu_receiber_gps_sky.DropDownClosed, AddressOf menu_receiber_gps_sky_closed
    NotifyIcon1.ContextMenuStrip.Items.Add(menu_receiber_gps)

  End Sub

  ''' <summary>
  ''' Builds the mail service menu with Start, Stop, State and View in that order. Start, Stop and
  ''' View get Click handlers; State has none.
  ''' </summary>
  Private Sub crear_menu_correo()

    menu_correo = New ToolStripMenuItem
    If idioma = "English" Then
      menu_correo.Text = "Mail Service Tellatra"
    Else
      menu_correo.Text = "Servicio Correo Tellatra"
    End If

    ' The drop-down opening and closing are wired before any sub-item exists. The handlers run
    ' only when the user opens the menu, after the whole menu is built.
    AddHandler menu_correo.DropDownOpened, AddressOf menu_correo_opnened
    AddHandler menu_correo.DropDownClosed, AddressOf menu_correo_closed

    If menu_correo_start Is Nothing Then
      menu_correo_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_correo_start.Text = "Start"
      Else
        menu_correo_start.Text = "Iniciar"
      End If
      menu_correo.DropDownItems.Add(menu_correo_start)
      AddHandler menu_correo_start.Click, AddressOf start_correo_click
    End If


    If menu_correo_stop Is Nothing Then
      menu_correo_stop = New ToolStripMenuItem
      If idioma = "English" Then
        menu_correo_stop.Text = "Stop"
      Else
        menu_correo_stop.Text = "Detener"
      End If
      menu_correo.DropDownItems.Add(menu_correo_stop)
      AddHandler menu_correo_stop.Click, AddressOf stop_correo_click
    End If

    If menu_correo_status Is Nothing Then
      menu_correo_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_correo_status.Text = "State"
      Else
        menu_correo_status.Text = "Estado"
      End If
      menu_correo.DropDownItems.Add(menu_correo_status)
    End If

    ' View is wired to hst_correo_click, the only mail item besides Start and Stop that reacts to
    ' a click.
    If menu_correo_hst Is Nothing Then
      menu_correo_hst = New ToolStripMenuItem
      If idioma = "English" Then
        menu_correo_hst.Text = "View"
      Else
        menu_correo_hst.Text = "Revisar"
      End If
      menu_correo.DropDownItems.Add(menu_correo_hst)
      AddHandler menu_correo_hst.Click, AddressOf hst_correo_click
    End If

    NotifyIcon1.ContextMenuStrip.Items.Add(menu_correo)

  End Sub
  ''' <summary>
  ''' Builds the messaging service menu with Start, Stop, State, View and Open in that order. Every
  ''' item except State gets a Click handler.
  ''' </summary>
  Private Sub crear_menu_telegram()

    menu_telegram = New ToolStripMenuItem
    If idioma = "English" Then
      ' The English caption is not a word-for-word translation of the Spanish one. Either way, the
      ' same items and handlers follow.
      menu_telegram.Text = "CyveTor Service"
    Else
      menu_telegram.Text = "Servicio Telegram Tellatra"
    End If

    AddHandler menu_telegram.DropDownOpened, AddressOf menu_telegram_opnened
    AddHandler menu_telegram.DropDownClosed, AddressOf menu_telegram_closed

    If menu_telegram_start Is Nothing Then
      menu_telegram_start = New ToolStripMenuItem
      If idioma = "English" Then
        menu_telegram_start.Text = "Start"
      Else
        menu_telegram_start.Text = "Iniciar"
      End If
      menu_telegram.DropDownItems.Add(menu_telegram_start)
      AddHandler menu_telegram_start.Click, AddressOf start_telegram_click
    End If

    If menu_telegram_stop Is Nothing Then
      menu_telegram_stop = New ToolStripMenuItem
      If idioma = "English" Then
        menu_telegram_stop.Text = "Stop"
      Else
        menu_telegram_stop.Text = "Detener"
      End If
      menu_telegram.DropDownItems.Add(menu_telegram_stop)
      AddHandler menu_telegram_stop.Click, AddressOf stop_telegram_click
    End If

    If menu_telegram_status Is Nothing Then
      menu_telegram_status = New ToolStripMenuItem
      If idioma = "English" Then
        menu_telegram_status.Text = "State"
      Else
        menu_telegram_status.Text = "Estado"
      End If
      menu_telegram.DropDownItems.Add(menu_telegram_status)
    End If
    If menu_telegram_hst Is Nothing Then
      menu_telegram_hst = New ToolStripMenuItem
      If idioma = "English" Then
        menu_telegram_hst.Text = "View"
      Else
        menu_telegram_hst.Text = "Revisar"
      End If
      menu_telegram.DropDownItems.Add(menu_telegram_hst)
      AddHandler menu_telegram_hst.Click, AddressOf hst_telegram_click
    End If
    ' Open is wired to rec_telegram_click, separate from View's hst_telegram_click, so the two
    ' items can act on their own.
    If menu_telegram_rec Is Nothing Then
      menu_telegram_rec = New ToolStripMenuItem
      If idioma = "English" Then
        menu_telegram_rec.Text = "Open"
      Else
        menu_telegram_rec.Text = "Abrir"

      End If
      menu_telegram.DropDownItems.Add(menu_telegram_rec)
      AddHandler menu_telegram_rec.Click, AddressOf rec_telegram_click
    End If

    ' The parent item is added to the tray menu last, after all five sub-items, so it shows up
    ' complete.
    NotifyIcon1.ContextMenuStrip.Items.Add(menu_telegram)
  End Sub
End Class
