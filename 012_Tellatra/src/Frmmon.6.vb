' Main monitoring window of the server: on load it prepares the database and auxiliary databases,
' restores backed-up events and starts timers and background threads that keep the event list and
' related tables current. Timer2 polls stations every 2 seconds, Timer3 plays an alarm sound
' picked by the first list row and shows the event count, and Timer4 writes one serial-receiver
' row per minute. Worker threads share ListView1, the dbs connection and the reminder recordset
' opened at load. Each worker either loops or starts a replacement thread for itself, so a failure
' does not stop it for good. Menu handlers open the other forms and then give focus back to the
' first event row.
Imports ADODB
Imports System.Net.Mail
Imports System.Threading
Imports RemoteHandset
Imports System.IO.Ports
Imports System.IO.File
Imports System.Runtime.InteropServices
' Imports Interop.TAPI is not used: net48's System.dll holds a Friend type Interop, so that import is error BC30389.
Imports System.Security.Cryptography

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    'whatsapp

    'bandeja_reportes

    'Thread_fecha_hora
    'thread recibe sms
    'thread agregar y elimnar listview

    Private Sub Frmmon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call lengua.lgj_frmmon()

        ' database() runs first because recordatorio_rec, temp_bkp, the app_ext_web query and the
        ' timers all read or write through dbs.
        Try
            database()
            recordatorio_rec()

            ' NotClose is set here and cleared again only in the operator-change handler, just
            ' before the form is hidden.
            NotClose = True
            leerdisco()
            ' Mid(..., 1, 2) keeps the drive letter and colon of the data folder, for example "C:"
            ' from "C:\ProgramData\tellatra".
            seriediscolocal = NumeroSerieDisco(Mid(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra", 1, 2))
            registro()

            ' Intervals are set here but the timers are enabled only after temp_bkp, so the first
            ' ticks already see the restored events.
            Timer2.Interval = 2000
            Timer3.Interval = 3000
            Timer4.Interval = 60000
            ' Converting Now to UTC and back with ToLocalTime gives the local clock time again;
            ' fecha_mon uses dd/MM/yyyy, which sms_msj later compares against and passes to CDate.
            Dim fec_hor As Date
            fec_hor = Now
            fec_hor = fec_hor.ToUniversalTime
            fecha_mon = Format(fec_hor.ToLocalTime, "dd/MM/yyyy")
            fec_hor = Now
            fec_hor = fec_hor.ToUniversalTime
            hora_mon = Format(fec_hor.ToLocalTime, "HH:mm:ss")
            Label1.Text = fecha_mon
            Label2.Text = hora_mon
            ' Restores events saved in temporales_bkp into temporales before the list threads and
            ' Timer3 start reading that table.
            temp_bkp()
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ListView1.SelectedItems.Clear()
                End If
            End If
            Timer2.Enabled = True
            Timer3.Enabled = True
            Timer4.Enabled = True

            'Hilo para fecha y hora
            fecha_hora_thread = New Thread(AddressOf fecha_hora)
            fecha_hora_thread.Start()

            'hilo para agregar al listview
            thread_agrega_lv = New Thread(AddressOf agr_lv1)
            thread_agrega_lv.Start()

            'hilo para eliminar ListView
            thread_elimina_lv = New Thread(AddressOf elim_lv1)
            thread_elimina_lv.Start()

            'hilo para losw sms
            thread_sms_msj = New Thread(AddressOf sms_msj)
            thread_sms_msj.Start()

            ' SetApartmentState has to be called before Start, since it throws on a running
            ' thread; STA lets this thread host Windows Forms and COM objects.
            thread_pop_up = New Thread(AddressOf abrir_popup)
            thread_pop_up.SetApartmentState(ApartmentState.STA)
            thread_pop_up.Start()


            Dim rtm As New Recordset
            ' Only the first row of app_ext_web is checked; app_ext_bol is set when address is
            ' non-empty and enable converts to True, and it is never reset to False here.
            rtm.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If rtm.EOF = False Then
                If Not IsDBNull(rtm.Fields("address").Value) AndAlso Not IsDBNull(rtm.Fields("enable").Value) Then
                    If rtm.Fields("address").Value.ToString() <> "" Then
                        ' The string is converted to Boolean by VB rules, so "True" passes,
                        ' "False" does not, and any other text throws into the outer Catch.
                        If rtm.Fields("enable").Value.ToString() Then
                            app_ext_bol = True
                        End If
                    End If
                End If
            End If
            rtm.Close()
            rtm = Nothing

            ' Each auxiliary database follows the same steps: try to open it, and if that fails
            ' create it and try once more; its tables are checked only after a successful open.
            Try
                dbs_vigilancia = New Connection
                If carga_db(dbs_vigilancia, "vigilancia") = True Then
                    verifica_tablas_vig()
                Else
                    crear_basdat(dbs_vigilancia, "vigilancia")
                    If carga_db(dbs_vigilancia, "vigilancia") = True Then
                        verifica_tablas_vig()
                    End If
                End If
                ' The connection is needed only for the schema check, so it is closed and released
                ' here; each database sits in its own Try so one failure shows a message without
                ' skipping the others.
                If (Not dbs_vigilancia Is Nothing) Then
                    If dbs_vigilancia.State > 0 Then
                        dbs_vigilancia.Close()
                    End If
                    dbs_vigilancia = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try

            Try
                dbs_mantenimiento = New Connection
                If carga_db(dbs_mantenimiento, "mantenimiento") = True Then
                    verifica_tablas_mt()
                Else
                    crear_basdat(dbs_mantenimiento, "mantenimiento")
                    If carga_db(dbs_mantenimiento, "mantenimiento") = True Then
                        verifica_tablas_mt()
                    End If
                End If


                If (Not dbs_mantenimiento Is Nothing) Then
                    If dbs_mantenimiento.State > 0 Then
                        dbs_mantenimiento.Close()
                    End If
                    dbs_mantenimiento = Nothing
                End If


            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try

            Try
                dbs_reg_equipos = New Connection
                If carga_db(dbs_reg_equipos, "reg_equipos") = True Then
                    verifica_tablas_equ()
                Else
                    crear_basdat(dbs_reg_equipos, "reg_equipos")
                    If carga_db(dbs_reg_equipos, "reg_equipos") = True Then
                        verifica_tablas_equ()
                    End If
                End If

                If (Not dbs_reg_equipos Is Nothing) Then
                    If dbs_reg_equipos.State > 0 Then
                        dbs_reg_equipos.Close()
                    End If
                    dbs_reg_equipos = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try

            ' Any value of idioma other than "English" gives the Spanish caption.
            If idioma = "English" Then
                caption_mdi = "Integrated Security System - Server"
            Else
                caption_mdi = "Sistema Integrado de Seguridad - Servidor"
            End If

            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    'tablas temporales

    Private Sub temp_bkp()
        ' Any exception silently ends the copy; rows not yet copied stay in temporales_bkp and are
        ' tried again on the next load.
        Try
            rst_tmp_bkp = New Recordset
            rst_tmp_bkp.Open("select * from temporales_bkp", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rst_tmp_bkp.EOF = False
                Dim cmd_bkp As New ADODB.Command
                cmd_bkp.ActiveConnection = dbs
                ' A new Command is built for each row because the loop below appends 13 parameters
                ' to it, and the placeholders match the column list in order.
                cmd_bkp.CommandText = "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,receptor,linea) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each campo As String In {"fecha", "hora", "cuenta_mst", "nom_cuenta", "particion", "tipo", "prioridad", "codigo", "descripcion", "num_part", "color", "receptor", "linea"}
                    Dim valor As String = rst_tmp_bkp.Fields(campo).Value.ToString()
                    ' DBNull values become empty strings through ToString; Math.Max keeps the
                    ' declared size at least 1, since an empty value would otherwise give size 0,
                    ' for example a blank color field is sent as a 1-character parameter holding
                    ' "".
                    cmd_bkp.Parameters.Append(cmd_bkp.CreateParameter(campo, DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(valor.Length, 1), valor))
                Next
                cmd_bkp.Execute(RecordTypeEnum.adSimpleRecord, , CommandTypeEnum.adCmdText)
                ' The backup row is deleted only after its insert into temporales has run, so a
                ' failed insert leaves it in the backup.
                rst_tmp_bkp.Delete(AffectEnum.adAffectCurrent)
                rst_tmp_bkp.MoveNext()
            End While

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates the reminder table when it is missing and opens rst_recordatorio2 as an updatable
    ''' dynamic recordset that stays open; sms_msj later requeries it and deletes expired rows
    ''' through it.
    ''' </summary>
    Private Sub recordatorio_rec()
        Try
            If Existe("recordatorio", "tellatra") = False Then
                dbs.Execute("CREATE TABLE if not exists recordatorio (cuenta_mst  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,fecha_ini  VARCHAR(255)  NULL,indice  serial,fecha_fin  VARCHAR(255)  NULL,mensaje  TEXT  NULL)")
            End If
            rst_recordatorio2.Open("select * from recordatorio", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Every 2 seconds, while bloq_lv is 0, the delegate is handed the form and ListView1 so rows
    ''' are added on the UI side; if anything throws, the loop ends and incia_agr_lv starts a new
    ''' thread running this same method.
    ''' </summary>
    Sub agr_lv1()
        Try
            Do
                If bloq_lv = 0 Then
                    delegates_agrega_lv.agrega_lv.agrega_lv.apendtext(Me, ListView1, ver_estaciones)
                End If
                Thread.Sleep(2000)
            Loop
        Catch ex As Exception
            Err.Clear()
            incia_agr_lv()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces thread_agrega_lv with a fresh thread; the one that called this ends right after.
    ''' </summary>
    Private Sub incia_agr_lv()
        Try
            thread_agrega_lv = New Thread(AddressOf agr_lv1)
            thread_agrega_lv.Start()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Makes one removal pass, unlike agr_lv1 it does not loop: after a 2-second pause it starts a
    ''' new thread for the next pass, so each pass runs on its own thread.
    ''' </summary>
    Sub elim_lv1()

        If bloq_lv = 0 Then
            delegates_elimina_lv.elimina_lv.elimina_lv.apendtext(Me, ListView1)
        End If
        Thread.Sleep(2000)
        inicia_elim_lv()

    End Sub

    Private Sub inicia_elim_lv()
        Try

            thread_elimina_lv = New Thread(AddressOf elim_lv1)
            thread_elimina_lv.Start()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Keeps the list under the top controls at a fixed offset; for example an 800 x 600 form gives
    ''' a 780 x 495 list at (5, 55).
    ''' </summary>
    Private Sub Frmmon_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ListView1.Top = 55
        ListView1.Left = 5
        ListView1.Width = Me.Width - 20
        ListView1.Height = Me.Height - 105

    End Sub

    ''' <summary>
    ''' Writes a change-of-operator history entry, then hides this form and shows frmpass.
    ''' </summary>
    Private Sub CambioDeOperadorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CambioDeOperadorToolStripMenuItem.Click
        Try
            Dim rst_co As Recordset
            rst_co = New Recordset
            ' Only the first partition row of account 0000 is used; when none exists, fixed values
            ' stand in for the account, partition and names.
            rst_co.Open("select * from particiones where cuenta_mst = '0000'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rst_co.EOF = True Then
                If idioma = "English" Then
                    ' DateTime.Parse turns the HH:mm:ss text into a DateTime on today's date.
                    If hist_dat({"0000", "001", "CIOP", "CHANGE OF OPERATOR", "9", Label3.Text + " - " + Label4.Text, "MONITORING SYSTEM", "MAINTENANCE", DateTime.Parse(hora_mon), fecha_mon, hora_mon + " - " + operador_trn + " -    Automatic Registration System", "0", "0", "", Nothing}) Then
                    End If
                Else
                    If hist_dat({"0000", "001", "CIOP", "CAMBIO DE OPERADOR", "9", Label3.Text + " - " + Label4.Text, "SISTEMA DE MONITOREO", "MANTENIMIENTO", DateTime.Parse(hora_mon), fecha_mon, hora_mon + " - " + operador_trn + " -  Registro Automático del Sistema", "0", "0", "", Nothing}) Then
                    End If
                End If
            Else
                If idioma = "English" Then
                    If hist_dat({rst_co.Fields("cuenta_mst").Value.ToString(), rst_co.Fields("num_part").Value.ToString(), "CIOP", "CHANGE OF OPERATOR", "9", Label3.Text + " - " + Label4.Text, rst_co.Fields("nom_cuenta").Value.ToString(), rst_co.Fields("particion").Value.ToString(), DateTime.Parse(hora_mon), fecha_mon, hora_mon + " - " + operador_trn + " -  Automatic Registration System", "0", "0", "", Nothing}) Then
                    End If
                Else
                    ' Unlike the other three branches this call is not wrapped in an If, but the
                    ' result of hist_dat is ignored in every branch, so the effect is the same.
                    hist_dat({rst_co.Fields("cuenta_mst").Value.ToString(), rst_co.Fields("num_part").Value.ToString(), "CIOP", "CAMBIO DE OPERADOR", "9", Label3.Text + " - " + Label4.Text, rst_co.Fields("nom_cuenta").Value.ToString(), rst_co.Fields("particion").Value.ToString(), DateTime.Parse(hora_mon), fecha_mon, hora_mon + " - " + operador_trn + " -  Registro Automático del Sistema", "0", "0", "", Nothing})
                End If
            End If

            rst_co.Close()
            rst_co = Nothing

            ' bt_cancel and NotClose are set before hiding so that the form's other code sees this
            ' as an operator change.
            bt_cancel = 1
            NotClose = False
            Me.Hide()

            frmpass.Show()

        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Every 2 seconds calls estaciones on the UI thread.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        estaciones()

    End Sub

    ''' <summary>
    ''' The first row's text picks the sound: "1" to "6" play s1.wav to s6.wav from the tellatra
    ''' data folder, any other text or an empty list plays nothing.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.Items(0).Text = "1" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s1.wav")
                ElseIf ListView1.Items(0).Text = "2" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s2.wav")
                ElseIf ListView1.Items(0).Text = "3" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s3.wav")
                ElseIf ListView1.Items(0).Text = "4" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s4.wav")
                ElseIf ListView1.Items(0).Text = "5" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s5.wav")
                ElseIf ListView1.Items(0).Text = "6" Then
                    My.Computer.Audio.Play(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\s6.wav")

                End If
            End If
            total_evt = New Recordset
            ' The row count of temporales is shown in Label10 on every tick, whether or not a
            ' sound was played.
            total_evt = dbs.Execute("SELECT Count(*) as Total_Filas FROM temporales", , CommandTypeEnum.adCmdText)
            Label10.Text = total_evt.Fields("total_filas").Value.ToString()

            total_evt.Close()
            total_evt = Nothing

        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Once a minute registro() is called and, when dbs is open (State above 0), one row with trama
    ''' "@", tipo 4 and canal S1 is written to receiber_serial.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        Try
            registro()

            If dbs IsNot Nothing Then
                If dbs.State > 0 Then

                    ' replica is stored as the text "True" or "False".
                    Dim _usar_replica As String = "False"
                    If replica = True Then
                        _usar_replica = "True"
                    End If

                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" + CStr(4) + "','S1','" + _usar_replica + "')")

                End If
            End If


        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub


    ''' <summary>
    ''' Runs once a minute on its own thread: starts the GPS tracker when needed, purges old rep_usr
    ''' rows and deletes expired reminders.
    ''' </summary>
    Private Sub sms_msj()
        Try
            Do
                Dim rss As New RecordsetClass
                rss.Open("select cuenta_mst from gps_reg", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rss.EOF = False Then
                    ' The tracker starts only when at least one vehicle is in gps_reg and no
                    ' process runs this program, so a running copy is not started twice.
                    If (Array.FindAll(Process.GetProcesses(), Function(p) nombre_proceso(p) = "Rastreador_GPS_Gmap_Tellatra").Length = 0) Then
                        ' The tracker executable is started from the tellatra data folder with the
                        ' single argument "6".
                        Process.Start(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "tellatra", "Rastreador_GPS_Gmap_Tellatra.exe"), CStr(6))
                    End If
                End If
                rss.Close()

                ' Only rows whose fecha text equals today's fecha_mon are kept; the comparison is
                ' on text, so a row stored in another date format is deleted as well.
                dbs.Execute("delete from rep_usr where not fecha = '" + fecha_mon + "'")

                If Existe("recordatorio", "tellatra") = True Then
                    ' Requery reloads the recordset opened by recordatorio_rec so rows added since
                    ' the last pass are included.
                    rst_recordatorio2.Requery()
                    While rst_recordatorio2.EOF = False
                        ' Both dates go through CDate, so the comparison uses the current culture;
                        ' a reminder whose fecha_fin is the day before fecha_mon is deleted, one
                        ' ending on fecha_mon is kept.
                        If CDate(rst_recordatorio2.Fields("fecha_fin").Value.ToString()) < CDate(fecha_mon) Then
                            rst_recordatorio2.Delete(AffectEnum.adAffectCurrent)
                        End If
                        rst_recordatorio2.MoveNext()
                    End While
                End If
                Thread.Sleep(60000)
            Loop
        Catch ex As Exception
            ' After any failure the shared recordset references are dropped, the thread waits a
            ' minute and starts a new thread running this method.
            rst_whats = Nothing
            rst_sms_conf = Nothing
            rst_correo = Nothing
            Err.Clear()
            Thread.Sleep(60000)
            inicia_thread_sms_msj()
        End Try

    End Sub

    Private Sub inicia_thread_sms_msj()
        Try
            thread_sms_msj = New Thread(AddressOf sms_msj)
            thread_sms_msj.Start()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the log form without blocking, then puts focus back on the first event row.
    ''' </summary>
    Private Sub BitácoraDeNovedadesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BitácoraDeNovedadesToolStripMenuItem.Click
        Try
            frm_Bitacora.Show()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' The form opens as a modal dialog, so focus and selection return to the list only after it is
    ''' closed; the handlers below follow the same pattern.
    ''' </summary>
    Private Sub TablasDeEventosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TablasDeEventosToolStripMenuItem.Click
        Try
            frm_tabla.TopLevel = True
            frm_tabla.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub OToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OToolStripMenuItem.Click
        Try
            frm_opr.TopLevel = True
            frm_opr.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub MonitoreoDeAlarmasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonitoreoDeAlarmasToolStripMenuItem.Click
        Try
            frm_repf.Show()

        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Opens the IP receiver configuration as a modal dialog; this method has no Handles clause, so
    ''' it runs only if wired up elsewhere.
    ''' </summary>
    Private Sub ConfReceiberIpToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frm_conf_rec_ip.TopLevel = True
        frm_conf_rec_ip.ShowDialog()

    End Sub

    ''' <summary>
    ''' Opens the GPRS receiver configuration as a modal dialog; like the IP handler it has no
    ''' Handles clause.
    ''' </summary>
    Private Sub ConfReceiberGPRSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frm_conf_rec_gprs.TopLevel = True
        frm_conf_rec_gprs.ShowDialog()

    End Sub

    Private Sub PuertrodeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PuertrodeToolStripMenuItem.Click
    End Sub

    Private Sub EstadoDeCuentasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EstadoDeCuentasToolStripMenuItem.Click
        Try
            Frm_ctr_aper_cie.TopLevel = True
            Frm_ctr_aper_cie.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    Private Sub PizarraDigitalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PizarraDigitalToolStripMenuItem.Click
        Try
            Frm_averia.TopLevel = True
            Frm_averia.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    Private Sub UltimosHistoricosDeLasCuentasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltimosHistoricosDeLasCuentasToolStripMenuItem.Click
        Try
            Frm_est_hst.TopLevel = True
            Frm_est_hst.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub


    ''' <summary>
    ''' Opens the mail server settings as a modal dialog and returns focus to the first event row.
    ''' </summary>
    Private Sub CorreoElectronicotoolstripmenuitem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CorreoElectronicotoolstripmenuitem.Click
        'Correo electronico
        Try
            Frm_smtp.TopLevel = True
            Frm_smtp.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then
                ListView1.Items(0).Selected = True
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

End Class
