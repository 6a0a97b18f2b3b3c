' Tray context-menu handlers for a group of Windows services and receiver settings. Service items
' create a ServiceController by service name, read its Status, call Start or Stop, and usually
' poll with Refresh while Application.DoEvents keeps the tray responsive. Results are reported
' through NotifyIcon1 balloon tips. Receiver items write a 'True' connect flag through the shared
' ADODB connection dbs. Other items open forms or show a stored message from the database. Most
' handlers catch every exception themselves and report it by balloon or message box, or clear it
' without any feedback.
Imports system.globalization
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Math
Imports System.ServiceProcess

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "MENU CONTEXTUAL RECEIBER IP GPS"

    ''' <summary>
    ''' Starts Tellatra Receiber IP GPS. Unlike the other start handlers it has no polling loop, so
    ''' it reports only what the status reads immediately after Start.
    ''' </summary>
    Private Sub start_receiber_gps_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Receiber IP GPS")
            ' Start is attempted only from Stopped or StopPending. A service that is already
            ' Running, StartPending or Paused is left as it is, and no balloon is shown.
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                switch_service.Start()
                ' This check is made straight after Start with no Refresh or wait. The success
                ' balloon appears only if the status already reads Running at this point;
                ' otherwise the handler ends silently.
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Receiber IP GPS Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            ' Inside the Catch, Err.Description holds the caught exception's message. It is
            ' appended directly after the fixed text, with no separator.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Receiber IP GPS Iniciado..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Stops Tellatra Receiber and then Tellatra Eventos, in that order, within a single Try.
    ''' </summary>
    Private Sub stop_receiber_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Receiber")
            ' Stop is sent for any state other than Stopped or StopPending. A service that is
            ' already stopping is not waited on here.
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service.Stop()
                ' This wait has no deadline: it returns only once a refreshed status reads
                ' Stopped. DoEvents keeps the tray menu live during the wait, so other menu
                ' handlers can run while this one is still inside the loop.
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                    switch_service.Refresh()
                    Application.DoEvents()
                Loop
                ' After the loop exits the status is Stopped, so this balloon shows whenever the
                ' loop completes.
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Receiber Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
            ' Tellatra Eventos is only reached after Tellatra Receiber has been read as Stopped.
            ' If anything for Receiber throws, the catch runs and Eventos is left as it was.
            Dim switch_service1 = New ServiceController("Tellatra Eventos")
            ' Eventos gets the same Stopped/StopPending guard as Receiber, but it has no polling
            ' loop after Stop.
            If switch_service1.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service1.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service1.Stop()
                ' StopPending is accepted here because there is no wait. A service that has only
                ' begun stopping still produces the "Detenido" balloon.
                If switch_service1.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or switch_service1.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Eventos Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service1 Is Nothing = False Then
                switch_service1 = Nothing
            End If
        Catch ex As Exception
            ' A single message covers both services. It does not say which of the two failed, and
            ' if the error came from Receiber, Eventos was not touched.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Receiver / Eventos Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Menu handler for exit. Closing this form is what ends the tray session.
    ''' </summary>
    Private Sub salir_menu_click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing this form is the exit path from the tray menu. Mono ignores Close on a disabled
        ' form (the designer sets Enabled = False), so the form is enabled first.
        Me.Enabled = True
        Me.Close()
    End Sub

    Private Sub web_conf_menu_click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shows the configuration form through its default instance, so repeated clicks reuse the
        ' same form object rather than opening new ones.
        Frm_pri.Show()
    End Sub

    ''' <summary>
    ''' Starts Tellatra Control and then TellatraCtrRep. Each start is followed by a polling wait
    ''' with a 30-second cut-off.
    ''' </summary>
    Private Sub start_control_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Control")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                switch_service.Start()
                ' The deadline is counted from the moment Start returns, not from when the click
                ' happened.
                Dim limite As Date = Now.AddSeconds(30)
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                    switch_service.Refresh()
                    ' The loop leaves early only when the service reads Stopped and the deadline
                    ' has passed. For example, if the service dies 5 seconds after Start, polling
                    ' continues until second 30 and then exits with no balloon. A status stuck at
                    ' StartPending never satisfies this test and keeps the loop polling.
                    If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Now > limite Then Exit Do
                    Application.DoEvents()
                Loop
                ' Reached either after a Running status or after an early exit. The balloon is
                ' shown only in the Running case.
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Control Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
            ' TellatraCtrRep is handled only after Tellatra Control, in the same Try, so an error
            ' on Control means it is never attempted. It is started only from Stopped, not from
            ' StopPending, and success gives no balloon.
            switch_service = New ServiceController("TellatraCtrRep")
            ' The wait below follows the same Running-or-Stopped-after-30-seconds rule as the one
            ' used for Tellatra Control.
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Then
                switch_service.Start()
                Dim limite As Date = Now.AddSeconds(30)
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                    switch_service.Refresh()
                    If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Now > limite Then Exit Do
                    Application.DoEvents()
                Loop
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Control Iniciado..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Stops only Tellatra Control. TellatraCtrRep, which start_control_click also starts, is not
    ''' stopped by this handler.
    ''' </summary>
    Private Sub stop_control_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Control")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service.Stop()
                ' As with the other stop handlers, the wait has no time limit and depends on the
                ' service eventually reporting Stopped.
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                    switch_service.Refresh()
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Control Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            ' Any failure while reading status, stopping or refreshing lands here and is shown as
            ' a balloon together with the exception text.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Control Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

#Region "TELEGRAM"

    ''' <summary>
    ''' Opens the Telegram history form. The ServiceController reads Tellatra Telegram's status
    ''' first; if that service is not installed, reading Status throws and the error is shown in a
    ''' message box instead of opening the form.
    ''' </summary>
    Private Sub hst_telegram_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Telegram")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                frm_telegram.Show()
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            MsgBox(Err.Description)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Launches the Telegram station program if the stored configuration allows it. The Tellatra
    ''' Telegram status is read first, so a missing service ends in the message box.
    ''' </summary>
    Private Sub rec_telegram_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Telegram")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                Dim rs As New ADODB.Recordset
                ' Only the first row of whats_cfg is examined. An empty table skips all of the
                ' checks and launches nothing.
                rs.Open("select * from whats_cfg", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs.EOF = False Then
                    ' The row must have a non-null, non-empty password and an estado whose text is
                    ' exactly "True". A Boolean column converts to that text, but any other
                    ' spelling or a null estado fails the test.
                    If IsDBNull(rs.Fields("password").Value) = False Then
                        If rs.Fields("password").Value.ToString <> "" Then
                            If rs.Fields("estado").Value.ToString = "True" Then
                                ' A launch happens only when no process with the exact name
                                ' Telegram is running. This keeps repeated clicks from starting
                                ' another copy whenever such a process exists.
                                If Process.GetProcessesByName("Telegram").Length = 0 Then
                                    ' The program is expected under the machine-wide
                                    ' application-data folder, in a tellatra subfolder. Shell
                                    ' starts it minimised without taking focus, so the tray keeps
                                    ' focus.
                                    Shell(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\Telegram_estaciones.exe", AppWinStyle.MinimizedNoFocus)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Close runs only on the normal path. If the launch throws, the recordset is not
                ' closed before the message box appears.
                rs.Close()
                rs = Nothing
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            MsgBox(Err.Description)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Starts Tellatra Telegram with the same 30-second polling rule as the Control start. On
    ''' success no balloon is shown.
    ''' </summary>
    Private Sub start_telegram_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Telegram")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                switch_service.Start()
                Dim limite As Date = Now.AddSeconds(30)
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                    switch_service.Refresh()
                    If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Now > limite Then Exit Do
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) = True Then

                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            ' Errors when starting Tellatra Telegram are cleared with no balloon or message box,
            ' so a failed start gives no feedback.
            Err.Clear()
        End Try
    End Sub

    Private Sub stop_telegram_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Telegram")
            ' Stop is sent unless the service is already Stopped or StopPending. The wait that
            ' follows has no deadline.
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service.Stop()
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                    switch_service.Refresh()
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = True Then

                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            ' Unlike the start handler, a failed stop is reported with a balloon that includes the
            ' exception text.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Telegram Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

#End Region

#Region "MENU CONTEXTUAL RECEIBER IP"

    ''' <summary>
    ''' The history form is loaded for receiver IP1 before it is shown, so it opens with that
    ''' receiver's data. Any error is cleared with no message.
    ''' </summary>
    Private Sub revisar_receiber_ip1_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Frm_hst_receivers.carga_hst("IP1")
            Frm_hst_receivers.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

#End Region

#Region "CORREO"

    ''' <summary>
    ''' Opens the mail history form. As with Telegram, reading the status of a Tellatra Mail service
    ''' that is not installed throws into the message box.
    ''' </summary>
    Private Sub hst_correo_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Mail")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                ' The mail history form is opened the same way as the Telegram one, guarded by the
                ' status of Tellatra Mail.
                frm_correo.Show()
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            MsgBox(Err.Description)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Starts Tellatra Mail only from Stopped or StopPending, then shows a balloon once the service
    ''' reads Running.
    ''' </summary>
    Private Sub start_correo_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Mail")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                switch_service.Start()
                ' The same Refresh and DoEvents wait as the other start handlers. It returns when
                ' Tellatra Mail is read as Running, or still reads Stopped 30 seconds after the start.
                Dim limite As Date = Now.AddSeconds(30)
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                    switch_service.Refresh()
                    If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Now > limite Then Exit Do
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Mail Iniciado..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            ' Any failure in the mail start is reported with this balloon text and the exception
            ' message.
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Control Iniciado..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Stops Tellatra Mail using the same pattern as the other stop handlers: a guard, Stop, and an
    ''' unbounded Refresh/DoEvents wait.
    ''' </summary>
    Private Sub stop_correo_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Mail")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service.Stop()
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                    switch_service.Refresh()
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Mail Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Mail Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Stops Tellatra Receiber IP GPS. This stop waits until Stopped, while its start counterpart
    ''' does not wait at all.
    ''' </summary>
    Private Sub stop_receiber_gps_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim switch_service = New ServiceController("Tellatra Receiber IP GPS")
            If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) = False And switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) = False Then
                switch_service.Stop()
                Do Until switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                    switch_service.Refresh()
                    Application.DoEvents()
                Loop
                If switch_service.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Then
                    NotifyIcon1.BalloonTipText = "Servicio Tellatra Receiber IP GPS Detenido..!"
                    NotifyIcon1.ShowBalloonTip(5000)
                End If
            End If
            If switch_service Is Nothing = False Then
                switch_service = Nothing
            End If
        Catch ex As Exception
            NotifyIcon1.BalloonTipText = "Error Servicio Tellatra Receiber IP GPS Detenido..!" & Err.Description
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

#Region "MENU CONTEXTUAL RECEIBER IP INTERNET"

    ''' <summary>
    ''' Requests the internet receiver to connect by setting its flag in the database. No service is
    ''' contacted directly.
    ''' </summary>
    Private Sub start_receiber_internet_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            ' The recordset is opened only to test whether puerto_internet has any row. Its fields
            ' are never read.
            rs.Open("select * from puerto_internet", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                ' The update has no WHERE clause, so every row gets conectar set to the string
                ' 'True'. It runs on dbs directly, not through the read-only recordset.
                dbs.Execute("Update puerto_internet set conectar = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' On failure the recordset reference is dropped and the error is cleared, so the user
            ' gets no feedback from this item.
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

#End Region

#Region "MENU CONTEXTUAL RECEIBER IP GPRS"

    ''' <summary>
    ''' GPRS counterpart of the internet handler. If puerto_gprs has at least one row, conectar is
    ''' set to 'True' on all of its rows.
    ''' </summary>
    Private Sub start_receiber_gprs_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto_gprs", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto_gprs set conectar = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

#End Region

#Region "MENU CONTEXTUAL RECEIBER SERIAL"

    ''' <summary>
    ''' Serial receivers 1 to 8 share the same puerto table. Each handler checks that the table has
    ''' a row and then sets only its own numbered conectar column to 'True' on every row.
    ''' </summary>
    Private Sub start_receiber_serial1_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar1 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub start_receiber_serial2_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar2 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub start_receiber_serial3_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar3 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Serial 4. The same empty-table rule applies: with no rows in puerto, nothing is written and
    ''' nothing is reported.
    ''' </summary>
    Private Sub start_receiber_serial4_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar4 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub start_receiber_serial5_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar5 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub start_receiber_serial6_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar6 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub start_receiber_serial7_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar7 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Serial 8, the last numbered column handled from this menu.
    ''' </summary>
    Private Sub start_receiber_serial8_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset
        Try
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                dbs.Execute("Update puerto set conectar8 = 'True'")
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

#End Region

#Region "MENU CONTEXTUAL RECEIBER IP MENSAJE"

    ''' <summary>
    ''' Shows the stored status message for receiver IP 1 as a short balloon, read from the first
    ''' row of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_ip1_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As New ADODB.Recordset

        Try
            rs.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                ' A null or empty mensaje_ip1 shows nothing. Only non-empty text reaches the
                ' balloon.
                If IsDBNull(rs.Fields("mensaje_ip1").Value) = False Then
                    If rs.Fields("mensaje_ip1").Value.ToString <> "" Then
                        If idioma = "English" Then
                        End If
                        ' The message text is shown as stored, after a fixed "Receiber IP 1 - "
                        ' prefix, for 2000 ms, which is shorter than the 5000 ms used for service
                        ' balloons.
                        NotifyIcon1.BalloonTipText = "Receiber IP 1 - " & rs.Fields("mensaje_ip1").Value.ToString
                        NotifyIcon1.ShowBalloonTip(2000)
                    End If
                End If

            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' Any database error is cleared without a balloon, so a failed read looks the same as
            ' having no message.
            rs = Nothing
            Err.Clear()
        End Try
    End Sub

#End Region

End Class
