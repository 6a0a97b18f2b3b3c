' Builds the SMS submenu of the tray icon's context menu and keeps the tray's service submenus in
' step with Windows services each time they open. crear_menus sets the balloon text and then calls
' the per-area menu builders in a fixed order. The opened handlers read a ServiceController's
' status, and for SMS also the first row of the sms_conf table through the shared dbs connection.
' From that they set which of Start or Stop is enabled and which on/off image each status item
' shows. The revisar_receiber_* handlers each pass a fixed key to Frm_hst_receivers.carga_hst
' before showing that form.
Imports System.ServiceProcess
Imports ADODB
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates each child item only while its field is still Nothing, so the items and their Click
    ''' handlers are attached once for the life of the form. The parent menu_sms is created, wired
    ''' and appended to the context menu on every call. Child order in the dropdown is the six
    ''' status items, then Start, Stop and View.
    ''' </summary>
    Private Sub crear_menu_sms()
        Dim menu_sms As New ToolStripMenuItem
        menu_sms.Text = "Servicio SMS Tellatra"
        ' idioma must equal "English" exactly for English captions; any other value, including
        ' Nothing (compared as an empty string), gives the Spanish caption.
        If menu_sms1_status Is Nothing Then
            menu_sms1_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms1_status.Text = "SMS 1 State"
            Else
                menu_sms1_status.Text = "Estado SMS 1"
            End If
            ' Status items get no Click handler; they only carry the on/off image that
            ' menu_sms_opnened sets from the sms_conf estado1 to estado6 columns.
            menu_sms.DropDownItems.Add(menu_sms1_status)
        End If
        If menu_sms2_status Is Nothing Then
            menu_sms2_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms2_status.Text = "SMS 2 State"
            Else
                menu_sms2_status.Text = "Estado SMS 2"
            End If
            menu_sms.DropDownItems.Add(menu_sms2_status)
        End If
        If menu_sms3_status Is Nothing Then
            menu_sms3_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms3_status.Text = "SMS 3 State"
            Else
                menu_sms3_status.Text = "Estado SMS 3"
            End If
            menu_sms.DropDownItems.Add(menu_sms3_status)
        End If
        If menu_sms4_status Is Nothing Then
            menu_sms4_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms4_status.Text = "SMS 4 State"
            Else
                menu_sms4_status.Text = "Estado SMS 4"
            End If
            menu_sms.DropDownItems.Add(menu_sms4_status)
        End If
        If menu_sms_Web1_status Is Nothing Then
            menu_sms_Web1_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms_Web1_status.Text = "SMS Web 1 State"
            Else
                menu_sms_Web1_status.Text = "Estado SMS Web 1"
            End If
            menu_sms.DropDownItems.Add(menu_sms_Web1_status)
        End If
        If menu_sms_Web2_status Is Nothing Then
            menu_sms_Web2_status = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms_Web2_status.Text = "SMS Web 2 State"
            Else
                menu_sms_Web2_status.Text = "Estado SMS Web 2"
            End If
            menu_sms.DropDownItems.Add(menu_sms_Web2_status)
        End If
        If menu_sms_start Is Nothing Then
            menu_sms_start = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms_start.Text = "Start"
            Else
                menu_sms_start.Text = "Iniciar"
            End If
            menu_sms.DropDownItems.Add(menu_sms_start)
            ' Only Start, Stop and View are clickable; which of Start and Stop is enabled is
            ' decided when the submenu opens, not here.
            AddHandler menu_sms_start.Click, AddressOf start_sms_click
        End If
        If menu_sms_stop Is Nothing Then
            menu_sms_stop = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms_stop.Text = "Stop"
            Else
                menu_sms_stop.Text = "Detener"
            End If
            menu_sms.DropDownItems.Add(menu_sms_stop)
            AddHandler menu_sms_stop.Click, AddressOf stop_sms_click
        End If
        If menu_sms_hst Is Nothing Then
            menu_sms_hst = New ToolStripMenuItem
            If idioma = "English" Then
                menu_sms_hst.Text = "View"
            Else
                menu_sms_hst.Text = "Revisar"
            End If
            menu_sms.DropDownItems.Add(menu_sms_hst)
            AddHandler menu_sms_hst.Click, AddressOf hst_sms_click
        End If
        ' Wiring DropDownOpened makes the images and enabled states reflect the service and table
        ' at the moment the user opens the submenu rather than when the menu was built.
        AddHandler menu_sms.DropDownOpened, AddressOf menu_sms_opnened
        ' Appends to the end of the tray's context menu, so the SMS submenu's position depends on
        ' which builders crear_menus has run before this one.
        NotifyIcon1.ContextMenuStrip.Items.Add(menu_sms)
    End Sub
    ''' <summary>
    ''' Each revisar_receiber_* handler follows the same two steps: load the history for one
    ''' receiver key, then show the form. If carga_hst throws, Show is never reached and the error
    ''' is discarded, so nothing appears to the user.
    ''' </summary>
    Private Sub revisar_receiber_ip2_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("IP2")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_ip3_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("IP3")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_risco_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("RISCO")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_ajax_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("AJAX")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_ademco_ip_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The key here is "ADEMCO_IP1", not the handler's suffix; a mismatch between handler
            ' name and key also holds for the pm handler ("PM") and the ademco_listen handler
            ' ("ADEMCO_LISTEN").
            Frm_hst_receivers.carga_hst("ADEMCO_IP1")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_pm_ip_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("PM")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_ademco_listen_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("ADEMCO_LISTEN")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_sia_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SIA")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial1_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL1")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial2_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL2")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial3_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL3")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial4_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL4")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub revisar_receiber_serial5_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL5")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial6_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL6")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial7_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL7")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_serial8_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("SERIAL8")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub revisar_receiber_netio_click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Frm_hst_receivers.carga_hst("NETIO")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Sets the balloon text by language first, then builds the submenus; the order of the calls
    ''' below is the order crear_menu_sms appends in, so moving a call moves its submenu in the tray
    ''' menu.
    ''' </summary>
    Private Sub crear_menus()
        If idioma = "English" Then
            NotifyIcon1.BalloonTipText = "Tellatra Control Is Running"
        Else
            NotifyIcon1.BalloonTipText = "Tellatra Control está Corriendo"
        End If
        crear_menu_control()
        crear_menu_receiber()
        crear_menu_correo()
        crear_menu_sms()
        crear_menu_telegram()
        crear_menu_receiber_gps()
        crear_menu_web_conf()
        crear_menu_salir()
    End Sub
    Private Sub menu_sms_closed(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Runs each time the SMS submenu opens. Start/Stop come from the "Tellatra SMS" service and
    ''' the line states from the first row of sms_conf.
    ''' </summary>
    Private Sub menu_sms_opnened(sender As Object, e As EventArgs)
        ' Reading Status throws if the service is not installed or cannot be queried; the Catch
        ' then leaves every item with whatever image and enabled state it had from the last
        ' opening.
        Try
            Dim svc_ctrl As New ServiceController("Tellatra SMS")
            Dim rs As Recordset
            ' Only Stopped and StopPending count as stopped; Running, StartPending, Paused and the
            ' other pending states all enable Stop and disable Start. The images are the same in
            ' both branches; only Enabled differs.
            If svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                menu_sms_stop.Image = My.Resources._stop
                menu_sms_stop.Enabled = False
                menu_sms_start.Image = My.Resources.start
                menu_sms_start.Enabled = True
            Else
                menu_sms_stop.Image = My.Resources._stop
                menu_sms_stop.Enabled = True
                menu_sms_start.Image = My.Resources.start
                menu_sms_start.Enabled = False
            End If
            If Not svc_ctrl Is Nothing Then
                ' Clears the local reference only; the ServiceController is created fresh on each
                ' opening, so no status is cached between openings.
                svc_ctrl = Nothing
            End If

            rs = New Recordset
            ' Uses the shared dbs connection, which must already be open; read-only access is
            ' enough because the handler only reads.
            rs.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Only the first row is read; an empty table skips every image update and leaves the
            ' previous images in place.
            If Not rs.EOF Then
                ' Compares the text form of each field: a Boolean column gives "True" or "False",
                ' while a null or any other value matches neither branch and keeps the current
                ' image.
                If rs.Fields("estado1").Value.ToString = "True" Then
                    menu_sms1_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado1").Value.ToString = "False" Then
                    menu_sms1_status.Image = My.Resources.service_off
                End If

                If rs.Fields("estado2").Value.ToString = "True" Then
                    menu_sms2_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado2").Value.ToString = "False" Then
                    menu_sms2_status.Image = My.Resources.service_off
                End If

                If rs.Fields("estado3").Value.ToString = "True" Then
                    menu_sms3_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado3").Value.ToString = "False" Then
                    menu_sms3_status.Image = My.Resources.service_off
                End If

                If rs.Fields("estado4").Value.ToString = "True" Then
                    menu_sms4_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado4").Value.ToString = "False" Then
                    menu_sms4_status.Image = My.Resources.service_off
                End If

                ' estado5 and estado6 drive the two web items, so the column number is not the
                ' item number: estado5 feeds Web 1 and estado6 feeds Web 2.
                If rs.Fields("estado5").Value.ToString = "True" Then
                    menu_sms_Web1_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado5").Value.ToString = "False" Then
                    menu_sms_Web1_status.Image = My.Resources.service_off
                End If

                If rs.Fields("estado6").Value.ToString = "True" Then
                    menu_sms_Web2_status.Image = My.Resources.service_on
                ElseIf rs.Fields("estado6").Value.ToString = "False" Then
                    menu_sms_Web2_status.Image = My.Resources.service_off
                End If
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Runs each time the receiver submenu opens and reads both the "Tellatra Receiber" and
    ''' "Tellatra Eventos" services.
    ''' </summary>
    Private Sub menu_receiber_opnened(sender As Object, e As EventArgs)
        Try
            Dim svc_ctrl As New ServiceController("Tellatra Receiber")
            ' Captures whether the receiver service is stopped so that the second check below can
            ' combine it with the events service.
            Dim receiber_parado As Boolean = svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending)
            ' This first mapping is replaced by the second block further down, which writes the
            ' same five properties, so the outcome on screen comes from the combined check.
            If svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                menu_receiber_stop.Image = My.Resources._stop
                menu_receiber_stop.Enabled = False
                menu_receiber_start.Image = My.Resources.start
                menu_receiber_start.Enabled = True
                menu_receiber_status.Image = My.Resources.service_off
            ElseIf svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                menu_receiber_stop.Image = My.Resources._stop
                menu_receiber_stop.Enabled = True
                menu_receiber_start.Image = My.Resources.start
                menu_receiber_start.Enabled = False
                menu_receiber_status.Image = My.Resources.service_on
            End If
            If Not svc_ctrl Is Nothing Then
                svc_ctrl = Nothing
            End If
            ' The second service is read only after the first one succeeded; if either lookup
            ' throws, the Catch runs and no further items change.
            Dim svc_ctrl2 As New ServiceController("Tellatra Eventos")
            ' Shows the pair as stopped when either service is Stopped or StopPending. For
            ' example, with the receiver Running and the events service Stopped, the status shows
            ' off, Start is enabled and Stop is disabled; both must be in some other state for
            ' Stop to be enabled.
            If receiber_parado Or svc_ctrl2.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl2.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                menu_receiber_stop.Image = My.Resources._stop
                menu_receiber_stop.Enabled = False
                menu_receiber_start.Image = My.Resources.start
                menu_receiber_start.Enabled = True
                menu_receiber_status.Image = My.Resources.service_off
            Else
                menu_receiber_stop.Image = My.Resources._stop
                menu_receiber_stop.Enabled = True
                menu_receiber_start.Image = My.Resources.start
                menu_receiber_start.Enabled = False
                menu_receiber_status.Image = My.Resources.service_on
            End If
            If Not svc_ctrl2 Is Nothing Then
                svc_ctrl2 = Nothing
            End If
        Catch ex As Exception
            ' Unlike the other opened handlers, a failure here is shown as a one-second balloon
            ' tip using the icon's current title and icon. Err carries the caught exception's
            ' description at this point.
            NotifyIcon1.ShowBalloonTip(1000, NotifyIcon1.BalloonTipTitle, "Error - " & Err.Description, NotifyIcon1.BalloonTipIcon)
            Err.Clear()
        End Try
    End Sub
    Private Sub menu_control_closed(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Runs each time the control submenu opens and reads the "Tellatra Control" service.
    ''' </summary>
    Private Sub menu_control_opnened(sender As Object, e As EventArgs)
        Try
            Dim svc_ctrl As New ServiceController("Tellatra Control")
            ' Same stopped test as the other handlers, written negated: any status other than
            ' Stopped or StopPending gets the running layout, which enables Stop and shows the on
            ' image.
            If Not (svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending)) Then
                menu_control_stop.Image = My.Resources._stop
                menu_control_stop.Enabled = True
                menu_control_start.Image = My.Resources.start
                menu_control_start.Enabled = False
                menu_control_status.Image = My.Resources.service_on
            Else
                menu_control_stop.Image = My.Resources._stop
                menu_control_stop.Enabled = False
                menu_control_start.Image = My.Resources.start
                menu_control_start.Enabled = True
                menu_control_status.Image = My.Resources.service_off
            End If
            If Not svc_ctrl Is Nothing Then
                svc_ctrl = Nothing
            End If
        Catch ex As Exception
            ' A failed status read is discarded silently, so the control items keep their previous
            ' images and enabled states.
            Err.Clear()
        End Try
    End Sub
    Private Sub menu_telegram_closed(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Same Start/Stop/status mapping for the "Tellatra Telegram" service: Stopped or StopPending
    ''' enables Start, any other status enables Stop.
    ''' </summary>
    Private Sub menu_telegram_opnened(sender As Object, e As EventArgs)
        Try
            Dim svc_ctrl As New ServiceController("Tellatra Telegram")
            ' StartPending and Paused fall into the Else branch, so Stop is offered while the
            ' service is still starting.
            If svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                menu_telegram_stop.Image = My.Resources._stop
                menu_telegram_stop.Enabled = False
                menu_telegram_start.Image = My.Resources.start
                menu_telegram_start.Enabled = True
                menu_telegram_status.Image = My.Resources.service_off
            Else
                menu_telegram_stop.Image = My.Resources._stop
                menu_telegram_stop.Enabled = True
                menu_telegram_start.Image = My.Resources.start
                menu_telegram_start.Enabled = False
                menu_telegram_status.Image = My.Resources.service_on
            End If
            If Not svc_ctrl Is Nothing Then
                svc_ctrl = Nothing
            End If

        Catch ex As Exception
            ' Errors, including a missing service, are discarded without notice to the user.
            Err.Clear()
        End Try
    End Sub
    Private Sub menu_correo_closed(sender As Object, e As EventArgs)
    End Sub
    Private Sub menu_receiber_gps_closed(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Same Start/Stop/status mapping for the "Tellatra Mail" service, refreshed on each opening;
    ''' errors are swallowed and leave the items as they were.
    ''' </summary>
    Private Sub menu_correo_opnened(sender As Object, e As EventArgs)
        Try
            Dim svc_ctrl As New ServiceController("Tellatra Mail")
            ' The status item's image follows the same stopped test as Start and Stop, so the
            ' image and the enabled buttons always agree after a successful read.
            If svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or svc_ctrl.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                menu_correo_stop.Image = My.Resources._stop
                menu_correo_stop.Enabled = False
                menu_correo_start.Image = My.Resources.start
                menu_correo_start.Enabled = True
                menu_correo_status.Image = My.Resources.service_off
            Else
                menu_correo_stop.Image = My.Resources._stop
                menu_correo_stop.Enabled = True
                menu_correo_start.Image = My.Resources.start
                menu_correo_start.Enabled = False
                menu_correo_status.Image = My.Resources.service_on
            End If
            If Not svc_ctrl Is Nothing Then
                svc_ctrl = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Class
