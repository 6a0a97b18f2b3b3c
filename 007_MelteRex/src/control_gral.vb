' Runs the module's long-lived background workers. Each inicia_ starter creates a background
' thread for one polling loop and keeps it in a module field, and a loop that catches an error
' logs it and calls its own starter to replace itself. vig_report polls control_reportes every
' half second, uses time-of-day strings to decide whether a post's reporting window is open, and
' passes open posts to reporte_vig. reporte_vig keeps a due time per account and post in
' reportes_vig; when its time test passes, or the post is new, it starts registra_no_rept_vig,
' which records the miss in no_reportes and starts busca_falto_dlg with an alarm payload.
' Parameterised SQL goes through comando_sql, and a separate loop purges expired reminders.
Imports System.Management
Partial Module control
    Private thread_backup As Threading.Thread
    ''' <summary>
    ''' Each thread field holds only the most recently started worker of its kind; a restart from a
    ''' loop's Catch overwrites the reference.
    ''' </summary>
    Friend thread_busca_falla As Threading.Thread
    Friend thread_elim_ap_cie As Threading.Thread
    Friend thread_vigi_crt As Threading.Thread
    Friend thread_vig_reports As Threading.Thread
    Private thread_sin_apert As Threading.Thread
    Friend thread_limp_recordatorio As Threading.Thread
    Private thread_rep_vig As Threading.Thread
    Private contador_autotest As Integer = 0
    '----Se crea thread de deteccion de falla cuando existe un retardo de cierre
    Private Function inicia_busca_falla_retardo_cierres() As Boolean
        ' The Catch repeats the same creation and start once; if that second attempt throws, the
        ' exception is not caught here and reaches the caller.
        Try
            thread_busca_falla = New Threading.Thread(AddressOf busca_falla_retardo_cierres)
            ' Background threads do not keep the process alive, so these endless loops stop when
            ' the application exits.
            thread_busca_falla.IsBackground = True
            thread_busca_falla.Start()
        Catch ex As Exception
            Err.Clear()
            thread_busca_falla = New Threading.Thread(AddressOf busca_falla_retardo_cierres)
            thread_busca_falla.IsBackground = True
            thread_busca_falla.Start()
        End Try
    End Function


    '-----Elimina cierres que se mandaron mediante el programa-----
    '-----En ocasiones el receptor de IPS pide confirmacion de cierres desde aquí
    Private Function inicia_elimina_aper_cie() As Boolean
        Try
            thread_elim_ap_cie = New Threading.Thread(AddressOf elimina_ape_cie)
            thread_elim_ap_cie.IsBackground = True
            thread_elim_ap_cie.Start()

        Catch ex As Exception
            Err.Clear()
            thread_elim_ap_cie = New Threading.Thread(AddressOf elimina_ape_cie)
            thread_elim_ap_cie.IsBackground = True
            thread_elim_ap_cie.Start()


        End Try
    End Function

    '----------Vigilancia cortada control de reportes programados------
    Private Function inicia_vig_ctr_repo() As Boolean
        ' vig_report calls this from its own Catch, so a failed pass is replaced by a fresh thread
        ' instead of ending guard-report polling.
        Try
            thread_vig_reports = New Threading.Thread(AddressOf vig_report)
            thread_vig_reports.IsBackground = True
            thread_vig_reports.Start()
        Catch ex As Exception
            Err.Clear()
            thread_vig_reports = New Threading.Thread(AddressOf vig_report)
            thread_vig_reports.IsBackground = True
            thread_vig_reports.Start()

        End Try
    End Function

    ''' <summary>
    ''' Builds a text command bound to the given connection and appends one input parameter per
    ''' value, in order, so the values must match the ? placeholders left to right.
    ''' </summary>
    Private Function comando_sql(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        ' Every value is sent as adVarChar text sized to its length, with at least 1; for example,
        ' "" gets size 1 and "0042" gets size 4.
        For Each valor As Object In valores
            Dim texto As String = CStr(valor)
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Endless polling loop over every control_reportes row: it classifies each window as crossing
    ''' midnight or same-day and calls reporte_vig while the current time is inside it.
    ''' </summary>
    Friend Sub vig_report()
        Dim rs_rep_vig As ADODB.Recordset
        Try
            While True
                rs_rep_vig = New ADODB.Recordset
                ' The whole table is read again on each pass, so changes to a window apply within
                ' about one cycle.
                rs_rep_vig.Open("select * from control_reportes", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                While rs_rep_vig.EOF = False
                    Dim int_emp_e1 As Boolean

                    ' The times are compared as zero-padded "HH:mm:ss" strings, so ordinary string
                    ' order matches clock order; a start later than the end, such as 22:00:00 to
                    ' 06:00:00, is treated as crossing midnight.
                    If Format(Date.Parse(rs_rep_vig.Fields("hora_ini").Value.ToString), "HH:mm:ss") > Format(Date.Parse(rs_rep_vig.Fields("hora_fin").Value.ToString), "HH:mm:ss") Then
                        int_emp_e1 = Format(Date.Parse(rs_rep_vig.Fields("hora_ini").Value.ToString), "HH:mm:ss") < Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        ' Before midnight part of an overnight window: with start 22:00:00 and now
                        ' 23:30:00, "22:00:00" < "23:30:00" < "23:59:59", so the post is checked.
                        If int_emp_e1 = True And Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") < Format(Date.Parse("23:59:59"), "HH:mm:ss") Then
                            If reporte_vig(rs_rep_vig.Fields("cuenta_mst").Value.ToString, rs_rep_vig.Fields("cliente").Value.ToString, rs_rep_vig.Fields("intervalo").Value.ToString, rs_rep_vig.Fields("empresa").Value.ToString, rs_rep_vig.Fields("puesto").Value.ToString, rs_rep_vig.Fields("estacion").Value.ToString) = True Then
                            End If
                        Else
                            'segundo rango finaliza el dia
                            If Format(Date.Parse(rs_rep_vig.Fields("hora_fin").Value.ToString), "HH:mm:ss") > Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") And Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") > Format(Date.Parse("00:00:01"), "HH:mm:ss") Then
                                ' After midnight part: with end 06:00:00 and now 03:00:00,
                                ' "06:00:00" > "03:00:00" > "00:00:01", so the post is checked.
                                If reporte_vig(rs_rep_vig.Fields("cuenta_mst").Value.ToString, rs_rep_vig.Fields("cliente").Value.ToString, rs_rep_vig.Fields("intervalo").Value.ToString, rs_rep_vig.Fields("empresa").Value.ToString, rs_rep_vig.Fields("puesto").Value.ToString, rs_rep_vig.Fields("estacion").Value.ToString) = True Then
                                End If
                            End If
                        End If
                    Else

                        ' Same-day window: the post is checked only while start < now < end, and
                        ' only when start is strictly before end.
                        Dim int_emp_e2 As Boolean = (Format(Date.Parse(rs_rep_vig.Fields("hora_ini").Value.ToString), "HH:mm:ss") < Format(Date.Parse(rs_rep_vig.Fields("hora_fin").Value.ToString), "HH:mm:ss"))
                        If int_emp_e2 = True And Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") < Format(Date.Parse("23:59:59"), "HH:mm:ss") Then
                            If Format(Date.Parse(rs_rep_vig.Fields("hora_ini").Value.ToString), "HH:mm:ss") < Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") And Format(Date.Parse(rs_rep_vig.Fields("hora_fin").Value.ToString), "HH:mm:ss") > Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") Then
                                If reporte_vig(rs_rep_vig.Fields("cuenta_mst").Value.ToString, rs_rep_vig.Fields("cliente").Value.ToString, rs_rep_vig.Fields("intervalo").Value.ToString, rs_rep_vig.Fields("empresa").Value.ToString, rs_rep_vig.Fields("puesto").Value.ToString, rs_rep_vig.Fields("estacion").Value.ToString) = True Then
                                End If
                            End If
                        Else
                            ' This branch runs when start equals end or the clock reads 23:59:59;
                            ' if both times are already past, the post's no_reportes and
                            ' reportes_vig rows are deleted, resetting its tracking.
                            If Format(Date.Parse(rs_rep_vig.Fields("hora_fin").Value.ToString), "HH:mm:ss") < Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") And Format(Date.Parse(rs_rep_vig.Fields("hora_ini").Value.ToString), "HH:mm:ss") < Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") Then
                                comando_sql(dbs_vigilancia, "delete from no_reportes where cuenta_mst = ? and puesto = ?", rs_rep_vig.Fields("cuenta_mst").Value.ToString, rs_rep_vig.Fields("puesto").Value.ToString).Execute()
                                comando_sql(dbs_vigilancia, "delete from reportes_vig where cuenta_mst = ? and puesto = ?", rs_rep_vig.Fields("cuenta_mst").Value.ToString, rs_rep_vig.Fields("puesto").Value.ToString).Execute()
                            End If

                        End If
                    End If
                    rs_rep_vig.MoveNext()
                End While
                rs_rep_vig.Close()
                rs_rep_vig = Nothing

                ' Half-second pause between full passes over the table.
                Threading.Thread.Sleep(500)
            End While
        Catch ex As Exception
            ' The open recordset is closed before logging, then the loop restarts itself through
            ' inicia_vig_ctr_repo; this thread then ends, because the Catch is outside the While.
            Err.Clear()
            If rs_rep_vig Is Nothing = False Then
                If rs_rep_vig.State > 0 Then
                    rs_rep_vig.Close()
                End If
                rs_rep_vig = Nothing
            End If
            errors_log(ex.Message, "Control de Eventos - control - vig_crt_repo")
            inicia_vig_ctr_repo()
        End Try
    End Sub
    ''' <summary>
    ''' Every 10 seconds, deletes reminders whose end date has passed; on error it logs and restarts
    ''' itself through inicia_clean_record.
    ''' </summary>
    Friend Sub limpiar_recordatorios()
        Try
            While True
                ' fecha_fin is stored as dd/mm/YYYY text, so it is converted to a yyyy-mm-dd
                ' string and compared as text with today's date in that format; a reminder ending
                ' today is kept until the next day.
                dbs.Execute("delete from recordatorio where date_format(str_to_date(fecha_fin,'%d/%m/%Y'),'%Y-%m-%d') < '" & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & "'")
                Threading.Thread.Sleep(10000)
            End While
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Control de Eventos - control - limpia recordatorios")
            inicia_clean_record()
        End Try
    End Sub

    ''' <summary>
    ''' Start-once, retry-once starter for the reminder cleanup loop, also used by that loop to
    ''' replace itself after an error.
    ''' </summary>
    Private Sub inicia_clean_record()
        Try
            thread_limp_recordatorio = New Threading.Thread(AddressOf limpiar_recordatorios)
            thread_limp_recordatorio.IsBackground = True
            thread_limp_recordatorio.Start()
        Catch ex As Exception
            Err.Clear()
            thread_limp_recordatorio = New Threading.Thread(AddressOf limpiar_recordatorios)
            thread_limp_recordatorio.IsBackground = True
            thread_limp_recordatorio.Start()
        End Try
    End Sub
    ''' <summary>
    ''' Keeps one due-time row per account and post in reportes_vig. Database errors here are not
    ''' caught locally and propagate to vig_report's Catch, which restarts the polling thread.
    ''' </summary>
    Private Function reporte_vig(ByVal cuenta_mst As String, ByVal cliente As String, ByVal intervalo As String, ByVal empresa As String, ByVal puesto As String, ByVal estacion As String) As Boolean
        Dim inicio As Integer = 0
        Dim id_em As Double = 0
        Try
            inicio = 0
            ' The company id is the text after the first dash: for "X-12", InStr gives 2 and
            ' Mid(empresa, 3, 2) gives "12", so id_em = 12. If the text cannot be converted, the
            ' error is swallowed and id_em stays 0.
            inicio = InStr(empresa, "-")
            id_em = Mid(empresa, inicio + 1, Len(empresa) - inicio)
        Catch ex As Exception
            Err.Clear()
        End Try
        Dim interval As String = Format(Date.Parse(intervalo), "HH:mm:ss")
        Dim fecha_vig As New Date()
        Dim rs_vig_ctr As New ADODB.Recordset
        ' Looks up this account and post's stored date and time of the next expected report.
        rs_vig_ctr.Open(comando_sql(dbs_vigilancia, "select cuenta_mst,fecha,hora,puesto from reportes_vig where cuenta_mst = ? and puesto = ?", cuenta_mst, puesto), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs_vig_ctr.EOF = False Then
            Try
                ' If the stored date does not parse as dd-MM-yyyy, fecha_vig keeps Date's default
                ' value, which never matches today below.
                fecha_vig = Date.ParseExact(rs_vig_ctr.Fields("fecha").Value.ToString, "dd-MM-yyyy", Nothing)
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim hora_vig As String = Format(Date.Parse(rs_vig_ctr.Fields("hora").Value.ToString), "HH: mm:ss")
            ' interval_vig is whatever sumar_horas_rp_vig returns for the configured interval and
            ' the current time; it becomes the new stored hora when a miss is recorded.
            Dim interval_vig As String = sumar_horas_rp_vig(intervalo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"))

            ' Only rows stamped with today's date are evaluated; rows with other dates are left
            ' unchanged by this method.
            If Format(fecha_vig, "dd-MM-yyyy") = Format(Now, "dd-MM-yyyy") Then
                ' For example, with stored hora 10:00:00, interval_vig 10:30:00 and now 10:45:00,
                ' both string comparisons hold, so hora advances to 10:30:00 and a missed report
                ' is registered.
                If Format(Date.Parse((rs_vig_ctr.Fields("hora").Value.ToString)), "HH:mm:ss") < Format(Date.Parse(interval_vig), "HH:mm:ss") And Format(Date.Parse(interval_vig), "HH:mm:ss") < Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") Then
                    comando_sql(dbs_vigilancia, "update reportes_vig set hora = ? where cuenta_mst = ? and puesto = ?", interval_vig, cuenta_mst, puesto).Execute()
                    ' An upper bound of 6 gives seven slots; only 0 to 5 are filled, in the order
                    ' registra_no_rept_vig reads them back.
                    Dim array_datos_rep_vig_e1(6) As String
                    array_datos_rep_vig_e1(0) = cuenta_mst
                    array_datos_rep_vig_e1(1) = cliente
                    array_datos_rep_vig_e1(2) = intervalo
                    array_datos_rep_vig_e1(3) = empresa
                    array_datos_rep_vig_e1(4) = puesto
                    array_datos_rep_vig_e1(5) = estacion
                    ' Each miss runs on its own foreground thread, and the field keeps only the
                    ' latest one.
                    thread_rep_vig = New Threading.Thread(AddressOf registra_no_rept_vig)
                    thread_rep_vig.Start(array_datos_rep_vig_e1)
                Else
                    If Format(fecha_vig, "dd-MM-yyyy") < Format(Now, "dd-MM-yyyy") Then

                        If Format(Date.Parse((rs_vig_ctr.Fields("hora").Value.ToString)), "HH:mm:ss") > Format(Date.Parse(interval_vig), "HH:mm:ss") And Format((Now.ToUniversalTime.ToLocalTime), "HH:mm:ss") > Format(Date.Parse("00:00:01"), "HH:mm:ss") Then
                            comando_sql(dbs_vigilancia, "update reportes_vig set hora = ? where cuenta_mst = ? and puesto = ?", interval_vig, cuenta_mst, puesto).Execute()
                            Dim array_datos_rep_vig_e2(6) As String
                            array_datos_rep_vig_e2(0) = cuenta_mst
                            array_datos_rep_vig_e2(1) = cliente
                            array_datos_rep_vig_e2(2) = intervalo
                            array_datos_rep_vig_e2(3) = empresa
                            array_datos_rep_vig_e2(4) = puesto
                            array_datos_rep_vig_e2(5) = estacion
                            thread_rep_vig = New Threading.Thread(AddressOf registra_no_rept_vig)
                            thread_rep_vig.Start(array_datos_rep_vig_e2)
                        End If
                    End If
                End If
            End If
        Else
            ' First sighting of an account and post: a tracking row is created with today's date
            ' and the computed due time, and a missed report is registered right away.
            Dim hora_vig As String = sumar_horas_rp_vig(intervalo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"))
            comando_sql(dbs_vigilancia, "insert into  reportes_vig (cuenta_mst,cliente,hora,fecha,puesto,empresa,id_emp) values(?,?,?,?,?,?,?)", cuenta_mst, cliente, hora_vig, Format(Now, "dd-MM-yyyy"), puesto, empresa, CStr(id_em)).Execute()
            Dim array_datos_rep_vig_e3(6) As String
            array_datos_rep_vig_e3(0) = cuenta_mst
            array_datos_rep_vig_e3(1) = cliente
            array_datos_rep_vig_e3(2) = intervalo
            array_datos_rep_vig_e3(3) = empresa
            array_datos_rep_vig_e3(4) = puesto
            array_datos_rep_vig_e3(5) = estacion
            thread_rep_vig = New Threading.Thread(AddressOf registra_no_rept_vig)
            thread_rep_vig.Start(array_datos_rep_vig_e3)
        End If
        rs_vig_ctr.Close()
        rs_vig_ctr = Nothing
    End Function
    ''' <summary>
    ''' Runs on its own thread with the six values from reporte_vig: it creates or updates the
    ''' post's no_reportes row, resolves partition 001, and starts busca_falto_dlg with an alarm
    ''' payload.
    ''' </summary>
    Private Sub registra_no_rept_vig(ByVal datos_rep_vig As Object())
        Dim cuenta_mst As String = datos_rep_vig(0)
        Dim cliente As String = datos_rep_vig(1)
        Dim inetrvalo As String = datos_rep_vig(2)
        Dim empresa As String = datos_rep_vig(3)
        Dim puesto As String = datos_rep_vig(4)
        Dim estacion As String = datos_rep_vig(5)


        Dim interval_newe As String = ""

        Dim rs_n_vig_c As ADODB.Recordset = Nothing
        Try
            rs_n_vig_c = New ADODB.Recordset
            rs_n_vig_c.Open(comando_sql(dbs_vigilancia, "select * from no_reportes where cuenta_mst = ? and puesto = ?", cuenta_mst, puesto), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' A new post is inserted with its configured interval. An existing one has its
            ' intervalo replaced by sumar_horas_tst of that interval and the current time.
            If rs_n_vig_c.EOF = True Then
                comando_sql(dbs_vigilancia, "insert into no_reportes(cuenta_mst,cliente,intervalo,empresa,puesto,estacion)values(?,?,?,?,?,?)", cuenta_mst, cliente, inetrvalo, empresa, puesto, estacion).Execute()


            Else
                interval_newe = sumar_horas_tst(inetrvalo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"))
                comando_sql(dbs_vigilancia, "Update no_reportes set intervalo = ? where cuenta_mst = ? and puesto =?", interval_newe, cuenta_mst, puesto).Execute()
            End If

            rs_n_vig_c.Close()
            rs_n_vig_c = Nothing

            Dim rs_part_vig As New ADODB.Recordset
            ' The partition name comes from the main dbs connection, not dbs_vigilancia, and only
            ' partition number 001 is looked up.
            rs_part_vig.Open(comando_sql(dbs, "select cuenta_mst,num_part,particion from particiones where cuenta_mst = ? and num_part = '001'", cuenta_mst), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim part As String
            Dim id_p As String
            If rs_part_vig.EOF = False Then
                part = rs_part_vig.Fields("particion").Value.ToString
                id_p = rs_part_vig.Fields("num_part").Value.ToString
            Else
                ' If there is no partition row, the text in the current language is used as the
                ' name, and id 001 is kept so the payload stays complete.
                If idioma = "English" Then
                    part = "NO FOUND"
                    id_p = "001"
                Else
                    part = "NO ENCONTRADO"
                    id_p = "001"
                End If

            End If

            ' Payload slots 0 to 7 hold the account, client, partition, title, description, the
            ' literal code "VIGR", the literal "6" and the partition id; only the title and
            ' description text differ by language.
            If idioma = "English" Then
                Dim array_datos_rp_glg_v(8) As String
                array_datos_rp_glg_v(0) = cuenta_mst
                array_datos_rp_glg_v(1) = cliente
                array_datos_rp_glg_v(2) = part
                array_datos_rp_glg_v(3) = "MISSING REPORT WATCHMAN"
                array_datos_rp_glg_v(4) = "Company: " & empresa & " - (Position : " & puesto & ") - (Interval: " & interval_newe & ")"
                array_datos_rp_glg_v(5) = "VIGR"
                array_datos_rp_glg_v(6) = "6"
                array_datos_rp_glg_v(7) = id_p
                thread_sin_ap_glg = New Threading.Thread(AddressOf busca_falto_dlg)
                thread_sin_ap_glg.Start(array_datos_rp_glg_v)
            Else
                Dim array_datos_rp_glg_v(8) As String
                array_datos_rp_glg_v(0) = cuenta_mst
                array_datos_rp_glg_v(1) = cliente
                array_datos_rp_glg_v(2) = part
                array_datos_rp_glg_v(3) = "VIGILANTE NO REPORTA"
                array_datos_rp_glg_v(4) = "Empresa: " & empresa & " - (Puesto : " & puesto & ") - (Intervalo: " & inetrvalo & ")"
                array_datos_rp_glg_v(5) = "VIGR"
                array_datos_rp_glg_v(6) = "6"
                array_datos_rp_glg_v(7) = id_p
                thread_sin_ap_glg = New Threading.Thread(AddressOf busca_falto_dlg)
                thread_sin_ap_glg.Start(array_datos_rp_glg_v)
            End If
        Catch ex As Exception
            ' Errors are logged under the same tag as vig_report, and this thread then ends
            ' without restarting; the next due-time miss starts a new one.
            Err.Clear()
            If rs_n_vig_c Is Nothing = False Then
                If rs_n_vig_c.State > 0 Then
                    rs_n_vig_c.Close()
                End If
                rs_n_vig_c = Nothing
            End If
            errors_log(ex.Message, "Control de Eventos - control - vig_crt_repo")
        End Try


    End Sub
    ''' <summary>
    ''' Start-once, retry-once starter for the vig_ctr_ing loop, following the same pattern as the
    ''' other starters.
    ''' </summary>
    Private Function inicia_vig_ctr_ing() As Boolean
        Try
            thread_vigi_crt = New Threading.Thread(AddressOf vig_ctr_ing)
            thread_vigi_crt.IsBackground = True
            thread_vigi_crt.Start()
        Catch ex As Exception
            Err.Clear()
            thread_vigi_crt = New Threading.Thread(AddressOf vig_ctr_ing)
            thread_vigi_crt.IsBackground = True
            thread_vigi_crt.Start()
        End Try
    End Function
End Module
