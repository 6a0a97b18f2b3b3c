' Refreshes the icons of the tray menu's receiver submenus, and for the GPS receiver also which of
' start and stop is enabled, and reports stored receiver messages as balloon tips on NotifyIcon1.
' The GPS receiver's state comes from a Windows service through ServiceController. Every other
' receiver is read from a flag column in the first row of table puerto_ip, or puerto_ip_gps for
' SKY PATROL, over the form-level ADODB connection dbs, which must already be open. A flag of
' "True" shows service_on, "False" shows service_off plus any non-empty message, and an empty
' table shows service_off. Service errors appear as a balloon, database errors are cleared
' silently, and the closed handlers do nothing.
Imports System.ServiceProcess

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the GPS items from the live service status so that only one of start and stop is
    ''' enabled: a stopped or stopping service gets start enabled and stop disabled, and a running
    ''' one gets the reverse.
    ''' </summary>
    Private Sub menu_receiber_gps_opened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim estado_gps As ServiceController
            ' If no service with this name is installed, the first Status read throws
            ' InvalidOperationException, which jumps to the Catch and leaves the menu items as the
            ' previous opening set them.
            estado_gps = New ServiceController("Tellatra Receiber IP GPS")

            ' StopPending is grouped with Stopped, so a service that is still stopping already
            ' shows start enabled and the off icon.
            If estado_gps.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or estado_gps.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then

                menu_receiber_gps_stop.Image = My.Resources.Resources._stop
                menu_receiber_gps_stop.Enabled = False
                menu_receiber_gps_start.Image = My.Resources.Resources.start
                menu_receiber_gps_start.Enabled = True
                menu_receiber_gps_status.Image = My.Resources.Resources.service_off

            ElseIf estado_gps.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then

                ' Only Running reaches here. StartPending, Paused, PausePending and
                ' ContinuePending match neither branch, so images and Enabled flags keep what the
                ' last opening set. For example, a service that is still starting after being
                ' stopped keeps start enabled and the off icon.
                menu_receiber_gps_stop.Image = My.Resources.Resources._stop
                menu_receiber_gps_stop.Enabled = True
                menu_receiber_gps_start.Image = My.Resources.Resources.start
                menu_receiber_gps_start.Enabled = False
                menu_receiber_gps_status.Image = My.Resources.Resources.service_on

            End If
            ' Reached only when the status reads above succeeded; an exception goes straight to
            ' the Catch instead.
            If Not (estado_gps Is Nothing) Then
                ' Libera los recursos servicerecursos.
                estado_gps.Dispose()
                estado_gps = Nothing
            End If
        Catch ex As Exception

            ' Inside a Catch block Visual Basic fills Err from the caught exception, so
            ' Err.Description carries its message. The text is copied before Err is cleared, so
            ' clearing does not blank the balloon.
            NotifyIcon1.BalloonTipText = "Error - " & Err.Description
            Err.Clear()

            ' Requests a 1000 ms balloon, half the 2000 ms the database handlers request; Windows
            ' may adjust the shown duration.
            NotifyIcon1.ShowBalloonTip(1000)

        End Try

    End Sub

    ''' <summary>
    ''' Closing the IP 1 submenu saves or resets nothing; its state is read again on the next
    ''' opening.
    ''' </summary>
    Private Sub menu_receiber_ip1_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Reads only the first row of puerto_ip: estado_ip1 picks the icon and mensaje_ip1 supplies an
    ''' optional balloon message. The flag is compared as text, so a Boolean column yields "True" or
    ''' "False", while a DBNull value becomes "" and matches neither branch, leaving both images as
    ''' the previous opening set them.
    ''' </summary>
    Private Sub menu_receiber_ip1_opnened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset
            ' Each opening runs its own full-table query on dbs. If dbs is closed or the table is
            ' missing, Open throws and the Catch below returns with the menu unchanged.
            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                ' Only images change here; the start item's Enabled state is not set in this
                ' handler, unlike the GPS one.
                If rs_1.Fields("estado_ip1").Value.ToString() = "True" Then


                    menu_receiber_ip1_start.Image = My.Resources.Resources.start
                    menu_receiber_ip1_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_ip1").Value.ToString() = "False" Then

                    menu_receiber_ip1_start.Image = My.Resources.Resources.start
                    menu_receiber_ip1_status.Image = My.Resources.Resources.service_off
                    ' A message appears only when the flag is "False" and the column is neither
                    ' DBNull nor empty, so a message left in the row while the flag is "True" is
                    ' never shown.
                    If Not IsDBNull(rs_1.Fields("mensaje_ip1").Value) Then

                        If rs_1.Fields("mensaje_ip1").Value.ToString() <> "" Then
                            ' mensaje_tmp is a form-level field written by the IP 1, ADEMCO IP,
                            ' POWER MANAGE and ADEMCO LISTEN handlers, so it holds the status item
                            ' text of whichever of them last showed a message.
                            mensaje_tmp = menu_receiber_ip1_status.Text

                            ' Example: a mensaje_ip1 of "Puerto ocupado" gives the balloon text
                            ' "Receiber IP 1 - Puerto ocupado", requested for 2000 ms.
                            NotifyIcon1.BalloonTipText = "Receiber IP 1" & " - " & rs_1.Fields("mensaje_ip1").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If

                End If
            Else

                ' An empty table counts as stopped: the off icon is shown and no balloon appears.
                menu_receiber_ip1_status.Image = My.Resources.Resources.service_off

            End If
            ' Closing here releases the cursor before the next opening creates another; an
            ' exception above skips this and goes straight to the Catch.
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' Same first-row pattern as the IP 1 handler, driven by estado_ademco_ip1 and
    ''' mensaje_ademco_ip1; it also stores its status item text in the shared mensaje_tmp before
    ''' showing the balloon.
    ''' </summary>
    Private Sub menu_receiber_ademco_ip_opnened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_ademco_ip1").Value.ToString() = "True" Then


                    menu_receiber_ademco_ip_start.Image = My.Resources.Resources.start
                    menu_receiber_ademco_ip_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_ademco_ip1").Value.ToString() = "False" Then

                    menu_receiber_ademco_ip_start.Image = My.Resources.Resources.start
                    menu_receiber_ademco_ip_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_ademco_ip1").Value) Then

                        If rs_1.Fields("mensaje_ademco_ip1").Value.ToString() <> "" Then

                            mensaje_tmp = menu_receiber_ademco_ip_status.Text

                            ' With a stored message the balloon reads "Receiber ADEMCO IP 1 - "
                            ' followed by that message.
                            NotifyIcon1.BalloonTipText = "Receiber ADEMCO IP 1" & " - " & rs_1.Fields("mensaje_ademco_ip1").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If
            Else

                menu_receiber_ademco_ip_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for the POWER MANAGE receiver, using estado_pm and mensaje_pm from the first
    ''' row of puerto_ip, and it also writes mensaje_tmp.
    ''' </summary>
    Private Sub menu_receiber_pm_opnened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_pm").Value.ToString() = "True" Then


                    menu_receiber_pm_start.Image = My.Resources.Resources.start
                    menu_receiber_pm_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_pm").Value.ToString() = "False" Then

                    menu_receiber_pm_start.Image = My.Resources.Resources.start
                    menu_receiber_pm_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_pm").Value) Then

                        If rs_1.Fields("mensaje_pm").Value.ToString() <> "" Then
                            mensaje_tmp = menu_receiber_pm_status.Text

                            NotifyIcon1.BalloonTipText = "Receiber POWER MANAGE" & " - " & rs_1.Fields("mensaje_pm").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If

                End If
            Else

                menu_receiber_pm_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for ADEMCO LISTEN with estado_ademco_listen and mensaje_ademco_listen. It is
    ''' the fourth and final handler in this file that writes mensaje_tmp.
    ''' </summary>
    Private Sub menu_receiber_ademco_listen_opnened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_ademco_listen").Value.ToString() = "True" Then

                    menu_receiber_ademco_listen_start.Image = My.Resources.Resources.start
                    menu_receiber_ademco_listen_status.Image = My.Resources.Resources.service_on

                ElseIf rs_1.Fields("estado_ademco_listen").Value.ToString() = "False" Then

                    menu_receiber_ademco_listen_start.Image = My.Resources.Resources.start
                    menu_receiber_ademco_listen_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_ademco_listen").Value) Then

                        If rs_1.Fields("mensaje_ademco_listen").Value.ToString() <> "" Then
                            mensaje_tmp = menu_receiber_ademco_listen_status.Text

                            NotifyIcon1.BalloonTipText = "Receiber ADEMCO LISTEN" & " - " & rs_1.Fields("mensaje_ademco_listen").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If

                End If
            Else

                menu_receiber_ademco_listen_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' Like the IP 1 handler, these close handlers for IP 2, IP 3, Risco, NETIO, AJAX and SIA save
    ''' or reset nothing.
    ''' </summary>
    Private Sub menu_receiber_ip2_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub menu_receiber_ip3_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub menu_receiber_risco_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub menu_receiber_netio_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub menu_receiber_ajax_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub menu_receiber_sia_closed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' IP 2 version of the first-row pattern, using estado_ip2 and mensaje_ip2. From here on the
    ''' handlers leave mensaje_tmp alone and only set images and the balloon.
    ''' </summary>
    Private Sub menu_receiber_ip2_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_ip2").Value.ToString() = "True" Then


                    menu_receiber_ip2_start.Image = My.Resources.Resources.start
                    menu_receiber_ip2_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_ip2").Value.ToString() = "False" Then

                    menu_receiber_ip2_start.Image = My.Resources.Resources.start
                    menu_receiber_ip2_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_ip2").Value) Then

                        If rs_1.Fields("mensaje_ip2").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber IP 2" & " - " & rs_1.Fields("mensaje_ip2").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If
            Else

                menu_receiber_ip2_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub

    ''' <summary>
    ''' NETIO version reading estado_netio and mensaje_netio. A flag whose text is anything other
    ''' than exactly "True" or "False", such as "1", leaves the images unchanged.
    ''' </summary>
    Private Sub menu_receiber_netio_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_netio").Value.ToString() = "True" Then


                    menu_receiber_netio_start.Image = My.Resources.Resources.start
                    menu_receiber_netio_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_netio").Value.ToString() = "False" Then

                    menu_receiber_netio_start.Image = My.Resources.Resources.start
                    menu_receiber_netio_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_netio").Value) Then

                        If rs_1.Fields("mensaje_netio").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber IP NETIO" & " - " & rs_1.Fields("mensaje_netio").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If

            Else

                menu_receiber_netio_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub

    ''' <summary>
    ''' AJAX version reading estado_ajax and mensaje_ajax from the same first row of puerto_ip.
    ''' </summary>
    Private Sub menu_receiber_ajax_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_ajax").Value.ToString() = "True" Then


                    menu_receiber_ajax_start.Image = My.Resources.Resources.start
                    menu_receiber_ajax_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_ajax").Value.ToString() = "False" Then

                    menu_receiber_ajax_start.Image = My.Resources.Resources.start
                    menu_receiber_ajax_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_ajax").Value) Then

                        If rs_1.Fields("mensaje_ajax").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber IP AJAX" & " - " & rs_1.Fields("mensaje_ajax").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If
            Else

                menu_receiber_ajax_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub

    ''' <summary>
    ''' IP 3 version using estado_ip3 and mensaje_ip3; the balloon prefix is "Receiber IP 3".
    ''' </summary>
    Private Sub menu_receiber_ip3_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_ip3").Value.ToString() = "True" Then


                    menu_receiber_ip3_start.Image = My.Resources.Resources.start
                    menu_receiber_ip3_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_ip3").Value.ToString() = "False" Then

                    menu_receiber_ip3_start.Image = My.Resources.Resources.start
                    menu_receiber_ip3_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_ip3").Value) Then

                        If rs_1.Fields("mensaje_ip3").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber IP 3" & " - " & rs_1.Fields("mensaje_ip3").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If

            Else

                menu_receiber_ip3_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub

    ''' <summary>
    ''' Risco version using estado_risco and mensaje_risco; the balloon prefix is "Receiber Risco".
    ''' </summary>
    Private Sub menu_receiber_risco_opnened(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_risco").Value.ToString() = "True" Then


                    menu_receiber_risco_start.Image = My.Resources.Resources.start
                    menu_receiber_risco_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_risco").Value.ToString() = "False" Then

                    menu_receiber_risco_start.Image = My.Resources.Resources.start
                    menu_receiber_risco_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_risco").Value) Then

                        If rs_1.Fields("mensaje_risco").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber Risco" & " - " & rs_1.Fields("mensaje_risco").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If

            Else

                menu_receiber_risco_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try

    End Sub

    ''' <summary>
    ''' SIA version using estado_sia and mensaje_sia; like the others, it reads only the first row
    ''' even if the table holds more.
    ''' </summary>
    Private Sub menu_receiber_sia_opnened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset

            rs_1.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_sia").Value.ToString() = "True" Then


                    menu_receiber_sia_start.Image = My.Resources.Resources.start
                    menu_receiber_sia_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_sia").Value.ToString() = "False" Then

                    menu_receiber_sia_start.Image = My.Resources.Resources.start
                    menu_receiber_sia_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_sia").Value) Then

                        If rs_1.Fields("mensaje_sia").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber SIA" & " - " & rs_1.Fields("mensaje_sia").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If

            Else

                menu_receiber_sia_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub

    ''' <summary>
    ''' SKY PATROL version, the only database handler here that reads puerto_ip_gps instead of
    ''' puerto_ip, taking estado_sky and mensaje_sky from its first row.
    ''' </summary>
    Private Sub menu_receiber_gps_sky_opened(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rs_1 As New ADODB.Recordset

            ' This state comes only from the table, not from the Windows service the GPS handler
            ' above queries, so the two GPS submenus can show different icons.
            rs_1.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_1.EOF = False Then
                If rs_1.Fields("estado_sky").Value.ToString() = "True" Then


                    menu_receiber_gps_sky_start.Image = My.Resources.Resources.start
                    menu_receiber_gps_sky_status.Image = My.Resources.Resources.service_on


                ElseIf rs_1.Fields("estado_sky").Value.ToString() = "False" Then

                    menu_receiber_gps_sky_start.Image = My.Resources.Resources.start
                    menu_receiber_gps_sky_status.Image = My.Resources.Resources.service_off
                    If Not IsDBNull(rs_1.Fields("mensaje_sky").Value) Then

                        If rs_1.Fields("mensaje_sky").Value.ToString() <> "" Then

                            NotifyIcon1.BalloonTipText = "Receiber GPS SKY PATROL" & " - " & rs_1.Fields("mensaje_sky").Value.ToString()

                            NotifyIcon1.ShowBalloonTip(2000)
                        End If

                    End If
                End If

            Else

                ' An empty puerto_ip_gps table shows the off icon with no balloon, as an empty
                ' puerto_ip does for the other receivers.
                menu_receiber_gps_sky_status.Image = My.Resources.Resources.service_off

            End If
            rs_1.Close()
            rs_1 = Nothing

        Catch ex As Exception
            'Código Vacío. Salir o en silencio
            Err.Clear()


        End Try
    End Sub
End Class
