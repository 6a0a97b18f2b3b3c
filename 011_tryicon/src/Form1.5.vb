' Drives the tray icon's context menus for a set of receiver ports and Windows services. Each
' opened handler runs when its submenu opens, reads one row from a status table through dbs, and
' sets that submenu's start and status images. When the port reads as stopped and a message is
' stored, it also shows a notify-icon balloon with that message. base_dat opens a separate Jet
' database into serv_cn and server_rst and copies its lenguaje column into idioma. The click
' handlers use ServiceController to start or stop named Windows services, poll the status with
' Refresh while Application.DoEvents keeps the tray responsive, and report the outcome through the
' same NotifyIcon1 balloon.
Imports System.ServiceProcess
Imports ADODB


Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Refreshes the GPS EBS submenu from puerto_ip_gps each time it opens, so the icons show the
    ''' table as it is at that moment. Only estado_ebs and mensaje_ebs are read.
    ''' </summary>
    Private Sub menu_receiber_gps_ebs_opened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ' A new recordset is created on every opening, so no cursor is kept between menu
            ' openings.
            Dim prt_rst As New ADODB.Recordset

            ' Uses a read-only dynamic cursor. Only the current row, the first one, is examined,
            ' so any further rows in the table have no effect.
            prt_rst.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                ' estado_ebs is compared as text, since a Boolean field converts to "True" or
                ' "False". A Null field converts through DBNull to an empty string and matches
                ' neither branch, so both images keep whatever they showed before.
                If prt_rst.Fields("estado_ebs").Value.ToString = "True" Then

                    ' Both branches set the same start image, so only the status image tells
                    ' running from stopped.
                    menu_receiber_gps_ebs_start.Image = My.Resources.start
                    menu_receiber_gps_ebs_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado_ebs").Value.ToString = "False" Then

                    menu_receiber_gps_ebs_start.Image = My.Resources.start
                    menu_receiber_gps_ebs_status.Image = My.Resources.service_off

                    ' The message is only shown for a stopped port. IsDBNull guards the ToString
                    ' call, and the empty-string check skips blank messages. For example,
                    ' mensaje_ebs holding "timeout" gives the balloon text "Receiber GPS - EBS -
                    ' timeout".
                    If Not IsDBNull(prt_rst.Fields("mensaje_ebs").Value) Then

                        If prt_rst.Fields("mensaje_ebs").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber GPS - EBS - " & prt_rst.Fields("mensaje_ebs").Value.ToString
                            ' 2000 is the requested display time in milliseconds. NotifyIcon1 is
                            ' shared by every handler, so this text replaces whatever another
                            ' handler set last.
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                ' With no row, the port is shown as off, but the start image is left as it was.
                menu_receiber_gps_ebs_status.Image = My.Resources.service_off
            End If

            ' Releases the cursor before the local reference is dropped.
            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            ' Any error, such as a missing table or column, is discarded, and the submenu opens
            ' with whatever images it already had.
            Err.Clear()


        End Try


    End Sub

    ''' <summary>
    ''' The closed handlers have empty bodies. Images set while a submenu was open stay in place
    ''' until the next opening refreshes them.
    ''' </summary>
    Private Sub menu_receiber_internet_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub menu_receiber_gps_ebs_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub menu_receiber_gps_sky_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub menu_receiber_gprs_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub menu_receiber_serial1_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Follows the same pattern as the GPS EBS handler, but reads the puerto row, whose columns are
    ''' numbered per serial port. estado1 and mensaje1 belong to port 1, and the handlers below read
    ''' estado2 to estado8 and mensaje2 to mensaje8. A change to this logic has to be repeated in
    ''' all eight serial handlers.
    ''' </summary>
    Private Sub menu_receiber_serial1_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                ' Example: if estado1 is False and mensaje1 is empty, the off image is set and no
                ' balloon appears. If mensaje1 holds text, the balloon reads "Receiber Serial 1 -
                ' " followed by that text.
                If prt_rst.Fields("estado1").Value.ToString = "True" Then

                    menu_receiber_serial1_start.Image = My.Resources.start
                    menu_receiber_serial1_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado1").Value.ToString = "False" Then

                    menu_receiber_serial1_start.Image = My.Resources.start
                    menu_receiber_serial1_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje1").Value) Then

                        If prt_rst.Fields("mensaje1").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 1 - " & prt_rst.Fields("mensaje1").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                ' An empty puerto table marks port 1 as off.
                menu_receiber_serial1_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub


    Private Sub menu_receiber_serial2_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 2 variant, reading estado2 and mensaje2 from the same first row of puerto as the other
    ''' serial handlers.
    ''' </summary>
    Private Sub menu_receiber_serial2_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado2").Value.ToString = "True" Then

                    menu_receiber_serial2_start.Image = My.Resources.start
                    menu_receiber_serial2_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado2").Value.ToString = "False" Then

                    menu_receiber_serial2_start.Image = My.Resources.start
                    menu_receiber_serial2_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje2").Value) Then

                        If prt_rst.Fields("mensaje2").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 2 - " & prt_rst.Fields("mensaje2").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial2_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub

    Private Sub menu_receiber_serial3_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 3 variant, reading estado3 and mensaje3 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial3_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado3").Value.ToString = "True" Then

                    menu_receiber_serial3_start.Image = My.Resources.start
                    menu_receiber_serial3_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado3").Value.ToString = "False" Then

                    menu_receiber_serial3_start.Image = My.Resources.start
                    menu_receiber_serial3_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje3").Value) Then

                        If prt_rst.Fields("mensaje3").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 3 - " & prt_rst.Fields("mensaje3").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial3_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try


    End Sub

    Private Sub menu_receiber_serial4_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 4 variant, reading estado4 and mensaje4 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial4_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado4").Value.ToString = "True" Then

                    menu_receiber_serial4_start.Image = My.Resources.start
                    menu_receiber_serial4_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado4").Value.ToString = "False" Then

                    menu_receiber_serial4_start.Image = My.Resources.start
                    menu_receiber_serial4_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje4").Value) Then

                        If prt_rst.Fields("mensaje4").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 4 - " & prt_rst.Fields("mensaje4").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial4_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub

    Private Sub menu_receiber_serial5_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 5 variant, reading estado5 and mensaje5 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial5_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado5").Value.ToString = "True" Then

                    menu_receiber_serial5_start.Image = My.Resources.start
                    menu_receiber_serial5_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado5").Value.ToString = "False" Then

                    menu_receiber_serial5_start.Image = My.Resources.start
                    menu_receiber_serial5_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje5").Value) Then

                        If prt_rst.Fields("mensaje5").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 5 - " & prt_rst.Fields("mensaje5").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial5_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub

    Private Sub menu_receiber_serial6_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 6 variant, reading estado6 and mensaje6 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial6_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado6").Value.ToString = "True" Then

                    menu_receiber_serial6_start.Image = My.Resources.start
                    menu_receiber_serial6_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado6").Value.ToString = "False" Then

                    menu_receiber_serial6_start.Image = My.Resources.start
                    menu_receiber_serial6_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje6").Value) Then

                        If prt_rst.Fields("mensaje6").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 6 - " & prt_rst.Fields("mensaje6").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial6_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub

    Private Sub menu_receiber_serial7_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 7 variant, reading estado7 and mensaje7 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial7_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado7").Value.ToString = "True" Then

                    menu_receiber_serial7_start.Image = My.Resources.start
                    menu_receiber_serial7_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado7").Value.ToString = "False" Then

                    menu_receiber_serial7_start.Image = My.Resources.start
                    menu_receiber_serial7_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje7").Value) Then

                        If prt_rst.Fields("mensaje7").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 7 - " & prt_rst.Fields("mensaje7").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial7_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub

    Private Sub menu_receiber_serial8_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Port 8 variant, reading estado8 and mensaje8 from the first row of puerto.
    ''' </summary>
    Private Sub menu_receiber_serial8_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Dim prt_rst As New ADODB.Recordset

            prt_rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not prt_rst.EOF Then

                If prt_rst.Fields("estado8").Value.ToString = "True" Then

                    menu_receiber_serial8_start.Image = My.Resources.start
                    menu_receiber_serial8_status.Image = My.Resources.service_on

                ElseIf prt_rst.Fields("estado8").Value.ToString = "False" Then

                    menu_receiber_serial8_start.Image = My.Resources.start
                    menu_receiber_serial8_status.Image = My.Resources.service_off

                    If Not IsDBNull(prt_rst.Fields("mensaje8").Value) Then

                        If prt_rst.Fields("mensaje8").Value.ToString <> "" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 8 - " & prt_rst.Fields("mensaje8").Value.ToString
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If


                End If

            Else
                menu_receiber_serial8_status.Image = My.Resources.service_off
            End If

            prt_rst.Close()
            prt_rst = Nothing

        Catch ex As Exception
            Err.Clear()


        End Try

    End Sub


    ''' <summary>
    ''' Opens the server settings database and loads the interface language into idioma. serv_cn and
    ''' server_rst are assigned here and left open when the method returns, so later code can keep
    ''' using them. Calling base_dat again replaces both references.
    ''' </summary>
    Sub base_dat()

        Try

            Dim cnx As String
            ' The path is built from the all-users application data folder, so every Windows user
            ' on the machine reads the same file.
            cnx = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            ' Uses the Jet OLE DB provider with a database password. The empty user name and
            ' password arguments leave authentication to the connection string.
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & cnx & ";" & _
                                               "Jet OLEDB:Database Password=<db-password>", "", "")

            server_rst = New ADODB.Recordset
            ' Optimistic locking makes this recordset updatable, unlike the read-only recordsets
            ' the menu handlers use.
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' lenguaje from the first row replaces idioma only when it is neither Null nor empty;
            ' otherwise idioma keeps its previous value. On an empty serv_com table, reading the
            ' field at EOF raises an error, which the Catch discards, so idioma is again left
            ' unchanged.
            If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If

        Catch ex As Exception
            ' Failures opening the file or the table are not reported, and serv_cn may be left
            ' unopened.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens frm_sms after reading the status of the SMS Windows service. Reading Status throws
    ''' when no service with that name is installed. In that case the Catch shows the error
    ''' description in a message box instead of opening the form.
    ''' </summary>
    Private Sub hst_sms_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim service As New ServiceController("Tellatra SMS")

            If service.Status.Equals(ServiceControllerStatus.Stopped) = False Or _
            service.Status.Equals(ServiceControllerStatus.StopPending) = False Then

                ' Show is non-modal, so the handler returns as soon as the form appears.
                frm_sms.Show()

            End If

            If Not service Is Nothing Then
                service = Nothing
            End If

        Catch ex As Exception
            MsgBox(Err.Description)
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Starts the SMS service only when it is Stopped or StopPending. A service that is already
    ''' running or starting is left alone, and no balloon is shown.
    ''' </summary>
    Private Sub start_sms_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim service As New ServiceController("Tellatra SMS")

            If service.Status.Equals(ServiceControllerStatus.Stopped) = True Or _
            service.Status.Equals(ServiceControllerStatus.StopPending) = True Then

                ' Start only issues the request, and the service usually reports StartPending when
                ' it returns, which is why the loop below waits.
                service.Start()
                ' ServiceController caches Status, so Refresh is needed on each pass or the loop
                ' would never see the change. The wait ends when the service reports Running, or
                ' when it still reads Stopped 30 seconds after the start. DoEvents keeps the tray
                ' pumping messages, so other menu handlers can run while this one waits.
                Dim limite As Date = Now.AddSeconds(30)
                While Not service.Status.Equals(ServiceControllerStatus.Running)
                    service.Refresh()
                    If service.Status.Equals(ServiceControllerStatus.Stopped) And Now > limite Then Exit While
                    System.Windows.Forms.Application.DoEvents()
                End While

                ' The balloon appears only once Running has been seen. If the wait ended on
                ' Stopped after the deadline, nothing is shown.
                If service.Status.Equals(ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Tellatra SMS Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If


            End If

            If Not service Is Nothing Then
                service = Nothing
            End If

        Catch ex As Exception
            ' Start throws when the service cannot be started, for example when it is disabled or
            ' the user lacks the rights. The error description is then appended to the balloon
            ' text.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Tellatra SMS Iniciado..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Stops the SMS service unless it is already Stopped or StopPending. The two checks are joined
    ''' with And, so either of those states skips the stop.
    ''' </summary>
    Private Sub stop_sms_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim service As New ServiceController("Tellatra SMS")

            If service.Status.Equals(ServiceControllerStatus.Stopped) = False And _
            service.Status.Equals(ServiceControllerStatus.StopPending) = False Then

                ' Stop only sends the request, and the status passes through StopPending before it
                ' reaches Stopped.
                service.Stop()
                ' The loop's only exit is a Stopped status. It polls with Refresh and calls
                ' DoEvents in between, so other tray menu handlers can run while it waits.
                While Not service.Status.Equals(ServiceControllerStatus.Stopped)
                    service.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End While

                If service.Status.Equals(ServiceControllerStatus.Stopped) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra SMS Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If


            End If


            If Not service Is Nothing Then
                service = Nothing
            End If

        Catch ex As Exception
            ' Stop throws when the service cannot be stopped, for example when it does not accept
            ' stop requests. The balloon then carries the error description.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra SMS Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Starts the receiver service and then the events service. Each is started only if it is
    ''' Stopped or StopPending, and each one that reaches Running gets its own balloon.
    ''' </summary>
    Private Sub start_receiber_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim service As New ServiceController("Tellatra Receiber")

            If service.Status.Equals(ServiceControllerStatus.Stopped) = True Or _
            service.Status.Equals(ServiceControllerStatus.StopPending) = True Then

                service.Start()
                ' Uses the same 30-second rule as the SMS start. The deadline is measured from
                ' just after Start returns.
                Dim limite As Date = Now.AddSeconds(30)
                While Not service.Status.Equals(ServiceControllerStatus.Running)
                    service.Refresh()
                    If service.Status.Equals(ServiceControllerStatus.Stopped) And Now > limite Then Exit While
                    System.Windows.Forms.Application.DoEvents()
                End While

                If service.Status.Equals(ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Receiber Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If


            End If

            If Not service Is Nothing Then
                service = Nothing
            End If


            ' The events service is tried after the receiver service has reached Running or stayed
            ' Stopped for 30 seconds. If starting the receiver throws, control jumps to the catch and this
            ' service is never attempted. Its start is waited on the same way as the receiver's.
            Dim service_event As New ServiceController("Tellatra Eventos")

            ' This check is independent of the receiver: even when the receiver was already
            ' running, the events service is still started if it is stopped.
            If service_event.Status.Equals(ServiceControllerStatus.Stopped) = True Or _
                service_event.Status.Equals(ServiceControllerStatus.StopPending) = True Then

                service_event.Start()
                Dim limite As Date = Now.AddSeconds(30)
                While Not service_event.Status.Equals(ServiceControllerStatus.Running)
                    service_event.Refresh()
                    If service_event.Status.Equals(ServiceControllerStatus.Stopped) And Now > limite Then Exit While
                    System.Windows.Forms.Application.DoEvents()
                End While

                If service_event.Status.Equals(ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Eventos Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If


            End If

            If Not service_event Is Nothing Then
                service_event = Nothing
            End If

        Catch ex As Exception
            ' One message covers both services, so its text does not say which of the two starts
            ' failed.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Receiver / Eventos Iniciado..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try

    End Sub


End Class
