' Part of the main monitoring form, covering shutdown, keyboard and menu navigation, the station
' indicator labels and opening an event from the pending list. On shutdown the form writes an
' operator-close history record, closes the shared ADO recordsets and connections, kills two
' helper processes by name and ends the process. Pressing Enter or double-clicking a row loads
' that row from temporales, copies it to temporales_bkp, runs the event routines and shows
' frm_events modally. While a row is being opened, Timer2 is stopped and bloq_lv is set to 1.
' Queries built here go through comando_sql, which binds values as positional parameters on the
' shared connection dbs.
Imports System.Runtime.InteropServices.Marshal

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the shutdown sequence only when NotClose is False, which SalirToolStripMenuItem sets
    ''' just before closing. When NotClose is True the form closes and none of this runs. The
    ''' sequence ends with Application.Exit and End, so the process stops inside this handler.
    ''' </summary>
    Private Sub Frmmon_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try


            If NotClose = False Then


                ' Requery leaves the cursor on the first row, so the forward Find scans the whole
                ' recordset. When no row has cuenta_mst '0000', the cursor stops at EOF and the
                ' record is written with the fixed '0000' values instead of that row's fields.
                rst12.Requery()

                rst12.Find("cuenta_mst = '0000'", , ADODB.SearchDirectionEnum.adSearchForward)

                If rst12.EOF Then
                    ' The language branches differ only in their literal texts. Each passes a
                    ' 15-element array with code CIOP, type '9', the Label3 and Label4 text as
                    ' operator, and '0', '0', '' and Nothing at the end.
                    If idioma = "English" Then
                        ' Date.Parse throws if hora_mon cannot be parsed, and fecha_mon goes in as
                        ' the dd/MM/yyyy text hist_dat expects. The Catch block then exits the app
                        ' without running any of the cleanup below.
                        If hist_dat({"0000", "001", "CIOP", "CLOSE OPERATOR", "9", Label3.Text & " - " & Label4.Text, "MONITORING SYSTEM", "MAINTENANCE", Date.Parse(hora_mon), fecha_mon, hora_mon & " - " & operador_trn & " -    Automatic Registration System", "0", "0", "", Nothing}) Then
                        End If

                    Else

                        If hist_dat({"0000", "001", "CIOP", "CIERRE DE OPERADOR", "9", Label3.Text & " - " & Label4.Text, "SISTEMA DE MONITOREO", "MANTENIMIENTO", Date.Parse(hora_mon), fecha_mon, hora_mon & " - " & operador_trn & " -    Registro Automático del Sistema", "0", "0", "", Nothing}) Then
                        End If
                    End If

                Else
                    If idioma = "English" Then
                        ' Uses the row Find stopped on: element 0 is its cuenta_mst, 1 its
                        ' num_part, 6 its nom_cuenta and 7 its particion.
                        If hist_dat({rst12.Fields("cuenta_mst").Value.ToString, rst12.Fields("num_part").Value.ToString, "CIOP", "CLOSE OPERATOR", "9", Label3.Text & " - " & Label4.Text, rst12.Fields("nom_cuenta").Value.ToString, rst12.Fields("particion").Value.ToString, Date.Parse(hora_mon), fecha_mon, hora_mon & " - " & operador_trn & " -    Automatic Registration System", "0", "0", "", Nothing}) Then
                        End If

                    Else

                        hist_dat({rst12.Fields("cuenta_mst").Value.ToString, rst12.Fields("num_part").Value.ToString, "CIOP", "CIERRE DE OPERADOR", "9", Label3.Text & " - " & Label4.Text, rst12.Fields("nom_cuenta").Value.ToString, rst12.Fields("particion").Value.ToString, Date.Parse(hora_mon), fecha_mon, hora_mon & " - " & operador_trn & " -   Registro Automático del Sistema", "0", "0", "", Nothing})

                    End If
                End If

                ' Sounds are stopped before any recordset is closed.
                cierra_sonidos()
                ' ExitThread only asks this thread's message loop to end. Execution carries on in
                ' this handler, so the closes below still run before Application.Exit and End.
                Application.ExitThread()
                ' ADO Close raises an error on a recordset that is already closed, and a Nothing
                ' reference throws. Either error jumps to the Catch, which exits without the rest
                ' of this cleanup.
                rst1.Close()
                rst4.Close()
                rst5.Close()
                rst6.Close()
                rst7.Close()
                rst9.Close()
                rst10.Close()
                rst12.Close()
                rst19.Close()
                rst20.Close()
                rst21.Close()
                rst23.Close()
                rst97.Close()
                rst_est.Close()
                rst_sms_conf = Nothing
                rst_correo = Nothing
                rst_est = Nothing
                base_ver.Close()
                base_ver = Nothing
                dbs.Close()
                server_rst.Close()
                server_rst = Nothing
                rst_recordatorio2 = Nothing
                total_evt = Nothing

                ' dbs_vigilancia is optional here: it is closed only when present and its State is
                ' nonzero (adStateClosed is 0).
                If Not dbs_vigilancia Is Nothing Then
                    If dbs_vigilancia.State > 0 Then
                        dbs_vigilancia.Close()
                    End If
                    dbs_vigilancia = Nothing
                End If

                ' Some objects in this list, such as rst22 and rst53 through rst85, are released
                ' without Close being called on them here.
                dbs = Nothing
                dbs_H = Nothing
                dbs_b = Nothing
                dbs_v = Nothing
                DBS_H1 = Nothing
                rst1 = Nothing
                rst4 = Nothing
                rst5 = Nothing
                rst6 = Nothing
                rst7 = Nothing
                rst9 = Nothing
                rst10 = Nothing
                rst12 = Nothing
                rst19 = Nothing
                rst20 = Nothing
                rst21 = Nothing
                rst22 = Nothing
                rst23 = Nothing
                rst20 = Nothing
                rst53 = Nothing
                rst54 = Nothing
                rst55 = Nothing
                rst56 = Nothing
                rst57 = Nothing
                rst58 = Nothing
                rst60 = Nothing
                rst_whats = Nothing
                rst62 = Nothing
                rst63 = Nothing
                rst64 = Nothing
                rst65 = Nothing
                rst66 = Nothing
                rst67 = Nothing
                rst69 = Nothing
                rst70 = Nothing
                rst71 = Nothing
                rst72 = Nothing
                rst73 = Nothing
                rst74 = Nothing
                rst75 = Nothing
                rst76 = Nothing
                rst77 = Nothing
                rst78 = Nothing
                rst80 = Nothing
                rst81 = Nothing
                rst82 = Nothing
                rst83 = Nothing
                rst84 = Nothing
                rst85 = Nothing
                rst99 = Nothing
                rst97 = Nothing

                ' Kills at most one process named conf_web and one named
                ' Rastreador_GPS_Gmap_Tellatra, matched through nombre_proceso.
                cerrar_app("conf_web")
                cerrar_app("Rastreador_GPS_Gmap_Tellatra")
                Application.Exit()
                End
            End If
        Catch ex As Exception
            ' Any failure in the shutdown sequence is shown to the user, and the application still
            ' exits.
            MsgBox(ex.Message)
            Err.Clear()
            Application.ExitThread()
            Application.Exit()
            End
        End Try
    End Sub
    ' On Mono every managed program runs as mono-sgen: its name is that of the .exe its command line runs.
    Private Function nombre_proceso(p As Process) As String
        ' /proc/<pid>/cmdline holds the arguments separated by NUL characters. Element 1 is the
        ' program the runtime was started with, so "mono-sgen\0/opt/x/Foo.exe\0" gives "Foo". With
        ' fewer than two elements the result is Nothing, and a failed read throws to the caller.
        If p.ProcessName = "mono-sgen" Then Return IO.Path.GetFileNameWithoutExtension(IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0)).ElementAtOrDefault(1))
        Return p.ProcessName
    End Function
    ''' <summary>
    ''' Kills the first running process whose name (nombre_proceso) equals proceso exactly. The name has no
    ''' ".exe" suffix, and the comparison is case-sensitive. Other instances with the same name keep
    ''' running. Failures to kill are ignored.
    ''' </summary>
    Private Function cerrar_app(proceso As String)
        Dim p As Process
        Dim MyProcesses() As Process
        ' Works on a snapshot of the processes taken at call time. An exception from
        ' nombre_proceso is not caught here and reaches the caller.
        MyProcesses = Process.GetProcesses()
        For Each p In MyProcesses

            If Not p Is Nothing Then
                If nombre_proceso(p) = proceso Then
                    Try
                        p.Kill()
                    Catch ex As Exception

                    End Try

                    ' The loop stops at the first name match even when Kill failed.
                    Exit For
                End If
            End If

        Next p

    End Function
    ''' <summary>
    ''' F9 opens the history form modally. Enter acts like a double-click on the list, but only when
    ''' an item is selected.
    ''' </summary>
    Private Sub Frmmon_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.F9 Then
                frm_hist.TopLevel = True
                frm_hist.ShowDialog()
            ElseIf e.KeyCode = Keys.Enter Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        ListView1_DoubleClick(ListView1, Nothing)
                    End If
                End If
            ElseIf e.Handled = (e.KeyCode <> Keys.F10) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
            ' After every key, including F9 once its dialog closes, focus returns to ListView1 and
            ' its first row is selected.
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes ten station indicators. All start red, and each station found in rst_est turns its
    ''' label green.
    ''' </summary>
    Private Sub estaciones()

        Try
            Label12.BackColor = Color.Red
            Label13.BackColor = Color.Red
            Label14.BackColor = Color.Red
            Label15.BackColor = Color.Red
            Label16.BackColor = Color.Red
            Label17.BackColor = Color.Red
            Label18.BackColor = Color.Red
            Label19.BackColor = Color.Red
            Label20.BackColor = Color.Red
            Label21.BackColor = Color.Red

            rst_est.Requery()

            Do While rst_est.EOF = False

                ' Each numero maps to one label: "1" to "9" turn Label12 to Label20 green, and "0"
                ' turns Label21 green. Any other value leaves the labels unchanged, and duplicate
                ' rows only set the same label again.
                If rst_est.Fields("numero").Value.ToString = "1" Then

                    Label12.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "2" Then

                    Label13.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "3" Then

                    Label14.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "4" Then

                    Label15.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "5" Then

                    Label16.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "6" Then

                    Label17.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "7" Then

                    Label18.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "8" Then

                    Label19.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "9" Then

                    Label20.BackColor = Color.Green

                End If
                If rst_est.Fields("numero").Value.ToString = "0" Then

                    Label21.BackColor = Color.Green

                End If


                rst_est.MoveNext()
            Loop
        Catch ex As Exception
            ' On an error the labels keep the colours reached so far in the loop.
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' The menu handlers below share one pattern: show a form modally, then return focus to
    ''' ListView1 and select its first row.
    ''' </summary>
    Private Sub BuscarUsuariosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BuscarUsuariosToolStripMenuItem.Click
        Try
            frm_bscUsr.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub AdministrarCuentasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AdministrarCuentasToolStripMenuItem.Click
        Try
            frm_opclient.TopLevel = True
            frm_opclient.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub MiscelaneasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MiscelaneasToolStripMenuItem.Click
        Try
            frm_misc.TopLevel = True
            frm_misc.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub ReportesDeBitácoraToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportesDeBitácoraToolStripMenuItem.Click
        Try
            frm_rep_bit.TopLevel = True
            frm_rep_bit.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub DesactivarCuentasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DesactivarCuentasToolStripMenuItem.Click
        Try
            frm_desh.TopLevel = True
            frm_desh.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a text command on the shared dbs connection. Each value is appended in order as a
    ''' wide-string input parameter, so the first value fills the first ? in the SQL.
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            Dim texto As String = valor
            ' Nothing is bound as an empty string. The size is at least 1, so an empty value still
            ' gets a positive parameter size.
            If texto Is Nothing Then texto = ""
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Opens the focused pending event. The event row is looked up again in temporales, so an event
    ''' already removed by another station is reported rather than opened.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Dim rst As New ADODB.Recordset
        Try

            If ListView1.Items.Count > 0 Then

                Me.Cursor = Cursors.WaitCursor


                ' Timer2 is paused, bloq_lv is set to 1 and the list is disabled while the row is
                ' processed. bloq_lv is set back to 0 on every exit, including after the Catch.
                Timer2.Stop()
                bloq_lv = 1



                ListView1.Enabled = False

                ' SubItems(9) holds the temporales indice. If there is no focused item, this
                ' throws and the Catch block runs.
                rst.Open(comando_sql("select * from temporales where indice = ?", ListView1.FocusedItem.SubItems(9).Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' When the row is missing, another user has already attended the event, and the
                ' Else branch below says so.
                If Not rst.EOF Then


                    ' The row is copied to temporales_bkp with reg_estacion 'True'. A failed
                    ' insert, such as a duplicate indice, is ignored, and processing continues.
                    Try
                        comando_sql("INSERT INTO temporales_bkp (indice,fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,receptor,linea,reg_estacion) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,'True')", rst.Fields("indice").Value.ToString, rst.Fields("fecha").Value.ToString, rst.Fields("hora").Value.ToString, rst.Fields("cuenta_mst").Value.ToString, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString, rst.Fields("tipo").Value.ToString, rst.Fields("prioridad").Value.ToString, rst.Fields("codigo").Value.ToString, rst.Fields("descripcion").Value.ToString, rst.Fields("num_part").Value.ToString, rst.Fields("color").Value.ToString, rst.Fields("receptor").Value.ToString, rst.Fields("linea").Value.ToString).Execute()
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    ' recordatorios runs first. limpia_evt clears the previous event before
                    ' ini_evt and iguales receive the open recordset rst, so rst is closed only
                    ' after them.
                    recordatorios(rst.Fields("cuenta_mst").Value.ToString, rst.Fields("nom_cuenta").Value.ToString)

                    limpia_evt()
                    ini_evt(rst)
                    iguales(rst.Fields("cuenta_mst").Value.ToString, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString, rst.Fields("num_part").Value.ToString, rst.Fields("prioridad").Value.ToString, rst.Fields("codigo").Value.ToString, rst.Fields("tipo").Value.ToString, rst.Fields("descripcion").Value.ToString, rst.Fields("indice").Value, rst)
                    rst.Close()
                    rst = Nothing
                    ' Polling and the list are restored before frm_events is shown modally. rst is
                    ' set to Nothing at this point, so an error from the dialog skips the
                    ' recordset cleanup in the Catch.
                    Timer2.Start()
                    bloq_lv = 0
                    Me.Cursor = Cursors.Default

                    ListView1.Enabled = True
                    frm_events.TopLevel = True
                    frm_events.ShowDialog()

                    ListView1.Focus()
                    If ListView1.Items.Count > 0 Then ListView1.Items.Item(0).Selected = True

                Else
                    rst.Close()
                    ListView1.Enabled = True
                    If idioma = "English" Then
                        MsgBox("The Event was Attended by Another User", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("El Evento fue atendido por otro usuario", MsgBoxStyle.Exclamation)
                    End If
                End If

            End If
            ' Also reached when the list is empty: bloq_lv is cleared and Timer2 is started even
            ' though nothing was opened.
            bloq_lv = 0
            Timer2.Start()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            ' Cleanup for any failure. It closes rst only if it is open and clears the Filter on
            ' the shared rst12, rst10 and rst6, so they are left unfiltered. It then re-enables
            ' the list and restarts Timer2 before showing the error.
            Timer2.Stop()
            Err.Clear()
            If Not rst Is Nothing Then
                If rst.State > 0 Then
                    rst.Close()
                End If
                rst = Nothing
            End If
            rst12.Filter = ""
            rst10.Filter = ""
            rst6.Filter = ""
            ListView1.Enabled = True
            Timer2.Start()
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Err.Clear()
        End Try
        bloq_lv = 0

    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click

        ' Clearing NotClose lets Frmmon_FormClosed run the full shutdown sequence.
        NotClose = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Makes sure the operador table holds a row for the operator shown in Label4 (indice) and
    ''' Label3 (nombre). If no such row exists, one is inserted.
    ''' </summary>
    Private Sub operador_turno()
        Dim rst As New ADODB.Recordset
        Try
            ' The values are given in placeholder order: Label4.Text for indice, then Label3.Text
            ' for nombre.
            rst.Open(comando_sql("select * from operador where indice = ? and nombre = ?", Label4.Text, Label3.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rst.EOF Then
                comando_sql("insert into operador (indice,nombre) values (?,?)", Label4.Text, Label3.Text).Execute()
            Else

                comando_sql("update operador set nombre = ?, indice = ? where indice = ? and nombre = ?", Label3.Text, Label4.Text, Label4.Text, Label3.Text).Execute()
            End If
            rst.Close()
        Catch ex As Exception
            Err.Clear()
            ' On error, rst is closed only if it is still open. Errors are otherwise swallowed.
            If rst.State > 0 Then
                rst.Close()
                rst = Nothing

            End If

        End Try
    End Sub

    Private Sub Frmmon_Leave(sender As Object, e As EventArgs) Handles Me.Leave

    End Sub

    Private Sub leerdisco()
        Try

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
