' Routes monitored-account events into the database: an event is either queued as a pending row in
' temporales or written straight into its account's own history table, and matching events are
' fanned out to mail, SMS, notification and messaging queues per account or per group. event_call
' resolves station and partition and hands off to cuenta_desh, temp_dat_id or hist_dat_id; history
' writes go through hist_dat_id, which builds schema, table and columns on demand and restarts
' once through re_hist_dat_id. Every statement is a positional parameterized command from
' comando_sql. The fan-out routines share the module-level recordsets, so their calls must not
' overlap.
Imports ADODB
Module Module2

    ''' <summary>
    ''' These cursor fields live at module level. Both fan-out routines assign a fresh Recordset to
    ''' them for each loop, and their Catch blocks close whichever is still open. Two overlapping
    ''' calls would therefore replace each other's cursors.
    ''' </summary>
    Dim rst_tag_gprs As Recordset
    Dim rst_notify As Recordset
    Dim rst_tag_grp As Recordset
    Dim rst_grupo As Recordset
    Dim rst_notify_tipo As Recordset
    Dim rst_mail As Recordset
    Dim rst_mail_tipo As Recordset
    Dim rst_sms As Recordset
    Dim rst_sms_tipo As Recordset
    Dim rst_whats As Recordset
    Dim rst_whats_tipo As Recordset
    ''' <summary>
    ''' event_call reassigns this on each call with the deshabilita_est rows for the resolved
    ''' station number. A row there sends the event straight to history; no row sends it to the
    ''' pending queue.
    ''' </summary>
    Public rst_des_est As Recordset
    ''' <summary>
    ''' Set while re_hist_dat_id is restarting a history write on this thread.
    ''' </summary>
    <ThreadStatic()> Private hist_reintento As Boolean

    '****************************************************************************************************************************************************************************
    Public Function val_cuenta_id(ByVal cuenta As String) As String
        ' Keeps only the characters that Char.IsLetterOrDigit accepts, in their original order, so
        ' "12-34 A" becomes "1234A". An empty or all-punctuation input yields an empty string.
        Dim mis As String = ""
        Dim intC As Integer
        Dim txt_sust As String = ""
        ' Mid is 1-based, so the loop runs from 1 to Len and takes one character per step; the
        ' zero index on the next line then tests that single character.
        For intC = 1 To Len(cuenta)
            mis = Mid(cuenta, intC, 1)
            If Char.IsLetterOrDigit(mis, 0) Then
                txt_sust = txt_sust & mis
            End If
        Next
        val_cuenta_id = txt_sust
    End Function
    '****************************************************************************************************************************************************************************
    Public Function borra_space(ByVal texto As String) As String
        ' Rebuilds the text with each space replaced by '+' and every other character kept, so "a
        ' b c" gives "a+b+c". The result starts unassigned, so an empty input returns Nothing
        ' rather than "". Both callers in this module call it only after checking that the field
        ' is not empty.
        Dim ch As Integer
        For ch = 1 To Len(texto)
            If Mid(texto, ch, 1) = " " Then
                borra_space = borra_space & "+"
            Else
                borra_space = borra_space & Mid(texto, ch, 1)
            End If
        Next
    End Function
    '****************************************************************************************************************************************************************************
    Private Function verifica_group_sms_mail_notify(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal prioridad As String, ByVal codigo As String, ByVal descripcion As String, ByVal num_part As String, ByVal us_zn As String) As Boolean
        ' Sends one event to every delivery channel set up for every group the account belongs to.
        ' For each group it walks four config tables in a fixed order: mail, SMS, notification,
        ' then messaging. A config row fires only when the matching *_group_tipo table has a row
        ' for the same group, the same config id and this event's tipo, so the tipo tables act as
        ' per-recipient event filters. A failure ends the whole fan-out at that point, and rows
        ' already queued stay.
        Try
            ' Stays empty when the client has no location, and the empty string is still written
            ' into the url column of every queued message.
            Dim url_links As String = ""
            Dim rst_maps_g As New Recordset
            rst_maps_g.Open(comando_sql(dbs, "select cuenta,nombre,maps_google from cliente where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_maps_g.EOF Then
                If Not IsDBNull(rst_maps_g.Fields("maps_google").Value) Then
                    If Not CStr(rst_maps_g.Fields("maps_google").Value.ToString) = "" Then
                        ' Spaces become '+' first, then EscapeDataString percent-encodes the whole
                        ' value. A field "12.5, -7.25" becomes "12.5,+-7.25" and then
                        ' "12.5%2C%2B-7.25" in the map search link.
                        Dim cords As String = borra_space(CStr(rst_maps_g.Fields("maps_google").Value.ToString))
                        url_links = "https://www.google.com/maps?q=" & Uri.EscapeDataString(cords).ToString
                    End If
                End If
            End If
            ' Closed before the group loop so only one client cursor is held. The link is computed
            ' once per event and reused for every recipient in every group.
            rst_maps_g.Close()
            rst_maps_g = Nothing
            rst_grupo = New Recordset
            ' Joins group definitions to the membership table, giving one row per group the
            ' account is a member of. The group's nombre, not its id, keys every channel table
            ' queried below.
            rst_grupo.Open(comando_sql(dbs, "select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_grupo.EOF
                rst_mail = New Recordset
                ' Mail recipients of this group. Each row's id links it to its filter rows in
                ' correos_group_tipo through id_mail.
                rst_mail.Open(comando_sql(dbs, "select * from correos_group_conf where grupo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString)), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_mail.EOF
                    rst_mail_tipo = New Recordset
                    ' EOF here means this address is not subscribed to this event tipo, and
                    ' nothing is queued for it.
                    rst_mail_tipo.Open(comando_sql(dbs, "select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString), CStr(rst_mail.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_mail_tipo.EOF Then
                        ' One correos row per subscribed address, stamped with fecha_mon and
                        ' hora_mon and carrying the map link in url.
                        comando_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, CStr(rst_mail.Fields("mail").Value.ToString), fecha_mon, hora_mon).Execute()
                    End If
                    ' Each filter cursor is closed before MoveNext, so only one tipo cursor per
                    ' channel is open at a time.
                    rst_mail_tipo.Close()
                    rst_mail.MoveNext()
                End While
                rst_mail.Close()
                rst_sms = New Recordset
                ' SMS recipients of this group. Each row carries the number in num_sms and the
                ' port in puerto, and the filter table links to it through id_sms.
                rst_sms.Open(comando_sql(dbs, "select * from sms_msj_group_conf where grupo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString)), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_sms.EOF
                    rst_sms_tipo = New Recordset
                    rst_sms_tipo.Open(comando_sql(dbs, "select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString), CStr(rst_sms.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_sms_tipo.EOF Then
                        ' sms_msj declares its own local cursor with the same name, so this loop's
                        ' module-level rst_sms is not disturbed. It chooses the per-port table
                        ' from the puerto value.
                        sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, CStr(rst_sms.Fields("num_sms").Value.ToString), CStr(rst_sms.Fields("puerto").Value.ToString), url_links)
                    End If
                    rst_sms_tipo.Close()
                    rst_sms.MoveNext()
                End While
                rst_sms.Close()
                rst_notify = New Recordset
                ' Notification levels of this group. The filter table links to each row through
                ' id_nivel, and the row's nivel is copied into the queued notification.
                rst_notify.Open(comando_sql(dbs, "select * from notify_group_conf where grupo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString)), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_notify.EOF
                    rst_notify_tipo = New Recordset
                    rst_notify_tipo.Open(comando_sql(dbs, "select * from notify_group_tipo where grupo = ? and id_nivel = ? and tipo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString), CStr(rst_notify.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_notify_tipo.EOF Then
                        ' Unlike the mail rows, notification rows are stamped with the current
                        ' clock rather than fecha_mon and hora_mon, formatted as dd/MM/yyyy and
                        ' HH:mm:ss. Converting Now to UTC and back yields local time again.
                        comando_sql(dbs, "insert into notify (cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,nivel) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, Format(CDate(Now.ToUniversalTime.ToLocalTime), "dd/MM/yyyy"), Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss"), CStr(rst_notify.Fields("nivel").Value.ToString)).Execute()
                    End If
                    rst_notify_tipo.Close()
                    rst_notify.MoveNext()
                End While
                rst_notify.Close()
                rst_whats = New Recordset
                ' Messaging recipients of this group. The filter table links to each row through
                ' id_sms, as in the SMS tables.
                rst_whats.Open(comando_sql(dbs, "select * from whats_msj_group_conf where grupo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString)), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_whats.EOF
                    ' Service label for this recipient. It stays empty when neither flag reads
                    ' True. Both flags are checked in turn, so the second one wins when both are
                    ' set.
                    Dim tipo_service As String = ""
                    If Not IsDBNull(rst_whats.Fields("send_telegram").Value) Then
                        If Not CStr(rst_whats.Fields("send_telegram").Value.ToString) = "" Then
                            ' A Boolean column renders as "True" through ToString, so the test is
                            ' on text. A null or empty field leaves the label unchanged.
                            If CStr(rst_whats.Fields("send_telegram").Value.ToString) = "True" Then
                                tipo_service = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(rst_whats.Fields("send_whatsapp").Value) Then
                        If Not CStr(rst_whats.Fields("send_whatsapp").Value.ToString) = "" Then
                            If CStr(rst_whats.Fields("send_whatsapp").Value.ToString) = "True" Then
                                tipo_service = "Whatsapp"
                            End If
                        End If
                    End If
                    rst_whats_tipo = New Recordset
                    rst_whats_tipo.Open(comando_sql(dbs, "select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", CStr(rst_grupo.Fields("nombre").Value.ToString), CStr(rst_whats.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_whats_tipo.EOF Then
                        ' One row per subscribed recipient, with its number in num_sms1 and the
                        ' label chosen above in service. It is stamped with the current local
                        ' clock, like the notification rows.
                        comando_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, Format(CDate(Now.ToUniversalTime.ToLocalTime), "dd/MM/yyyy"), Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss"), CStr(rst_whats.Fields("num_sms").Value.ToString), tipo_service).Execute()
                    End If
                    rst_whats_tipo.Close()
                    rst_whats.MoveNext()
                End While
                rst_whats.Close()
                rst_grupo.MoveNext()
            End While
            ' Reached only when every group and channel finished without raising. The method's
            ' Boolean result is never assigned on any path.
            rst_grupo.Close()
        Catch ex As Exception
            ' Closes each shared cursor still open at the failure point; a State above zero means
            ' not closed. Err.Clear then drops the error, so the caller sees no exception.
            If rst_grupo.State > 0 Then rst_grupo.Close()

            If rst_mail.State > 0 Then rst_mail.Close()
            If rst_mail_tipo.State > 0 Then rst_mail_tipo.Close()

            If rst_sms.State > 0 Then rst_sms.Close()
            If rst_sms_tipo.State > 0 Then rst_sms_tipo.Close()

            If rst_notify.State > 0 Then rst_notify.Close()
            If rst_notify_tipo.State > 0 Then rst_notify_tipo.Close()

            If rst_whats.State > 0 Then rst_whats.Close()
            If rst_whats_tipo.State > 0 Then rst_whats_tipo.Close()

            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Private Function verifica_single_sms_mail_notify(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal prioridad As String, ByVal codigo As String, ByVal descripcion As String, ByVal num_part As String, ByVal us_zn As String) As Boolean
        ' Does the same fan-out as the group version, but keyed by the account itself. Each
        ' channel reads its per-account config table and fires only when the matching per-account
        ' tipo table has a row for the account, the config id and this event tipo. Here every
        ' queued row, notifications and messaging included, is stamped with fecha_mon and
        ' hora_mon.
        Try
            Dim url_links As String = ""
            Dim rst_maps_g As New Recordset
            rst_maps_g.Open(comando_sql(dbs, "select cuenta,nombre,maps_google from cliente where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_maps_g.EOF Then
                If Not IsDBNull(rst_maps_g.Fields("maps_google").Value) Then
                    If Not CStr(rst_maps_g.Fields("maps_google").Value.ToString) = "" Then
                        Dim cords As String = borra_space(CStr(rst_maps_g.Fields("maps_google").Value.ToString))

                        url_links = "https://www.google.com/maps?q=" & Uri.EscapeDataString(cords).ToString
                    End If
                End If
            End If
            rst_maps_g.Close()
            rst_maps_g = Nothing
            rst_mail = New Recordset
            ' No group join here: the correos_conf rows are the account's own mail recipients, and
            ' correos_tipo links to them through id_mail.
            rst_mail.Open(comando_sql(dbs, "select * from correos_conf where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_mail.EOF
                rst_mail_tipo = New Recordset
                rst_mail_tipo.Open(comando_sql(dbs, "select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", cuenta, CStr(rst_mail.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_mail_tipo.EOF Then
                    comando_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, CStr(rst_mail.Fields("mail").Value.ToString), fecha_mon, hora_mon).Execute()
                End If
                rst_mail_tipo.Close()
                rst_mail.MoveNext()
            End While
            rst_mail.Close()
            rst_sms = New Recordset
            ' The account's own SMS recipients. A matching sms_msj_tipo row hands the event to
            ' sms_msj with that row's number and port.
            rst_sms.Open(comando_sql(dbs, "select * from sms_msj_conf where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_sms.EOF
                rst_sms_tipo = New Recordset
                rst_sms_tipo.Open(comando_sql(dbs, "select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta, CStr(rst_sms.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_sms_tipo.EOF Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, CStr(rst_sms.Fields("num_sms").Value.ToString), CStr(rst_sms.Fields("puerto").Value.ToString), url_links)
                End If
                rst_sms_tipo.Close()
                rst_sms.MoveNext()
            End While
            rst_sms.Close()
            rst_notify = New Recordset
            ' The notification tables use cuenta_mst as the account column and id_nivel to link a
            ' filter row to its config row. The config row's nivel is copied into the
            ' notification.
            rst_notify.Open(comando_sql(dbs, "select * from notify_conf where cuenta_mst = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_notify.EOF
                rst_notify_tipo = New Recordset
                rst_notify_tipo.Open(comando_sql(dbs, "select * from notify_tipo where cuenta_mst = ? and id_nivel = ? and tipo = ?", cuenta, CStr(rst_notify.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_notify_tipo.EOF Then
                    comando_sql(dbs, "insert into notify (cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,nivel) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, fecha_mon, hora_mon, CStr(rst_notify.Fields("nivel").Value.ToString)).Execute()
                End If
                rst_notify_tipo.Close()
                rst_notify.MoveNext()
            End While
            rst_notify.Close()
            rst_whats = New Recordset
            ' The account's own messaging recipients, linked to whats_msj_tipo through id_sms.
            rst_whats.Open(comando_sql(dbs, "select * from whats_msj_conf where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_whats.EOF
                ' The label is picked as in the group fan-out: the messaging flag is checked last
                ' and overrides the other when both read True.
                Dim tipo_service As String = ""
                If Not IsDBNull(rst_whats.Fields("send_telegram").Value) Then
                    If Not CStr(rst_whats.Fields("send_telegram").Value.ToString) = "" Then
                        If CStr(rst_whats.Fields("send_telegram").Value.ToString) = "True" Then
                            tipo_service = "Telegram"
                        End If
                    End If
                End If
                If Not IsDBNull(rst_whats.Fields("send_whatsapp").Value) Then
                    If Not CStr(rst_whats.Fields("send_whatsapp").Value.ToString) = "" Then
                        If CStr(rst_whats.Fields("send_whatsapp").Value.ToString) = "True" Then
                            tipo_service = "Whatsapp"
                        End If
                    End If
                End If

                rst_whats_tipo = New Recordset
                rst_whats_tipo.Open(comando_sql(dbs, "select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta, CStr(rst_whats.Fields("id").Value.ToString), tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_whats_tipo.EOF Then
                    comando_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url_links, fecha_mon, hora_mon, CStr(rst_whats.Fields("num_sms").Value.ToString), tipo_service).Execute()
                End If
                rst_whats_tipo.Close()
                rst_whats.MoveNext()
            End While
            rst_whats.Close()
        Catch ex As Exception
            ' Closes any channel cursor left open at the failure point and clears the error, so
            ' partial output stays queued and the caller continues.
            If rst_mail.State > 0 Then rst_mail.Close()
            If rst_mail_tipo.State > 0 Then rst_mail_tipo.Close()

            If rst_sms.State > 0 Then rst_sms.Close()
            If rst_sms_tipo.State > 0 Then rst_sms_tipo.Close()

            If rst_notify.State > 0 Then rst_notify.Close()
            If rst_notify_tipo.State > 0 Then rst_notify_tipo.Close()

            If rst_whats.State > 0 Then rst_whats.Close()
            If rst_whats_tipo.State > 0 Then rst_whats_tipo.Close()
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Private Function verifica_evento(ByVal codigo As String, ByVal evento As String) As Boolean
        ' Decides whether an event qualifies from its code length and name. A code of three or
        ' more characters always qualifies; a shorter one, including an empty code, qualifies only
        ' for the six named events. So codigo "12" with evento "ROBO" gives True, while "12" with
        ' "FALLA" gives False.
        If Len(codigo) < 3 Then
            If evento = "PANICO" Then
                verifica_evento = True
            ElseIf evento = "INCENDIO" Then
                verifica_evento = True
            ElseIf evento = "ROBO" Then
                verifica_evento = True
            ElseIf evento = "ALARMA ACTIVADA" Then
                verifica_evento = True
            ElseIf evento = "APERTURA" Then
                verifica_evento = True
            ElseIf evento = "CIERRE" Then
                verifica_evento = True
            Else
                verifica_evento = False
            End If
        Else
            verifica_evento = True
        End If
    End Function
    '****************************************************************************************************************************************************************************
    Public Function sms_msj(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal prioridad As String, ByVal codigo As String, ByVal descripcion As String, ByVal num_part As String, ByVal num_sms As String, ByVal puerto As String, ByVal url As String) As Boolean
        ' The target table comes from the port text as given, so puerto "2" writes to sms_msj_2.
        Dim nom_tbl As String = "sms_msj_" & puerto
        Dim rst_sms As New Recordset
        ' Only the first row of sms_conf is read; it holds the settings for all four ports in
        ' numbered columns. An empty table queues no SMS.
        rst_sms.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Not rst_sms.EOF Then
            ' CDbl raises on a non-numeric puerto, and this method has no handler, so the
            ' exception reaches the caller, whose Catch ends its fan-out. Port values other than 1
            ' to 4 fall through and queue nothing.
            If CDbl(puerto) = 1 Then
                ' A port counts as set up only when its puerto, num_bits, pariedad, velocidad and
                ' bits columns are all non-null and non-empty. Any one missing drops the message
                ' without an error.
                If Not IsDBNull(rst_sms.Fields("puerto1").Value) Then
                    If Not CStr(rst_sms.Fields("puerto1").Value.ToString) = "" Then
                        If Not IsDBNull(rst_sms.Fields("puerto1").Value) Then
                            If Not CStr(rst_sms.Fields("puerto1").Value.ToString) = "" Then
                                If Not IsDBNull(rst_sms.Fields("num_bits1").Value) Then
                                    If Not CStr(rst_sms.Fields("num_bits1").Value.ToString) = "" Then
                                        If Not IsDBNull(rst_sms.Fields("pariedad1").Value) Then
                                            If Not CStr(rst_sms.Fields("pariedad1").Value.ToString) = "" Then
                                                If Not IsDBNull(rst_sms.Fields("velocidad1").Value) Then
                                                    If Not CStr(rst_sms.Fields("velocidad1").Value.ToString) = "" Then
                                                        If Not IsDBNull(rst_sms.Fields("bits1").Value) Then
                                                            If Not CStr(rst_sms.Fields("bits1").Value.ToString) = "" Then
                                                                ' Queues the SMS with the recipient number in
                                                                ' num_sms1 and the map link in url, stamped with
                                                                ' fecha_mon and hora_mon.
                                                                comando_sql(dbs, "insert into " & nom_tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url, num_sms, fecha_mon, hora_mon).Execute()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf CDbl(puerto) = 2 Then
                ' Port 2 repeats the port 1 checks on its own numbered columns, and ports 3 and 4
                ' below do the same on theirs.
                If Not IsDBNull(rst_sms.Fields("puerto2").Value) Then
                    If Not CStr(rst_sms.Fields("puerto2").Value.ToString) = "" Then
                        If Not IsDBNull(rst_sms.Fields("puerto2").Value) Then
                            If Not CStr(rst_sms.Fields("puerto2").Value.ToString) = "" Then
                                If Not IsDBNull(rst_sms.Fields("num_bits2").Value) Then
                                    If Not CStr(rst_sms.Fields("num_bits2").Value.ToString) = "" Then
                                        If Not IsDBNull(rst_sms.Fields("pariedad2").Value) Then
                                            If Not CStr(rst_sms.Fields("pariedad2").Value.ToString) = "" Then
                                                If Not IsDBNull(rst_sms.Fields("velocidad2").Value) Then
                                                    If Not CStr(rst_sms.Fields("velocidad2").Value.ToString) = "" Then
                                                        If Not IsDBNull(rst_sms.Fields("bits2").Value) Then
                                                            If Not CStr(rst_sms.Fields("bits2").Value.ToString) = "" Then
                                                                comando_sql(dbs, "insert into " & nom_tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url, num_sms, fecha_mon, hora_mon).Execute()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf CDbl(puerto) = 3 Then
                If Not IsDBNull(rst_sms.Fields("puerto3").Value) Then
                    If Not CStr(rst_sms.Fields("puerto3").Value.ToString) = "" Then
                        If Not IsDBNull(rst_sms.Fields("puerto3").Value) Then
                            If Not CStr(rst_sms.Fields("puerto3").Value.ToString) = "" Then
                                If Not IsDBNull(rst_sms.Fields("num_bits3").Value) Then
                                    If Not CStr(rst_sms.Fields("num_bits3").Value.ToString) = "" Then
                                        If Not IsDBNull(rst_sms.Fields("pariedad3").Value) Then
                                            If Not CStr(rst_sms.Fields("pariedad3").Value.ToString) = "" Then
                                                If Not IsDBNull(rst_sms.Fields("velocidad3").Value) Then
                                                    If Not CStr(rst_sms.Fields("velocidad3").Value.ToString) = "" Then
                                                        If Not IsDBNull(rst_sms.Fields("bits3").Value) Then
                                                            If Not CStr(rst_sms.Fields("bits3").Value.ToString) = "" Then
                                                                comando_sql(dbs, "insert into " & nom_tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url, num_sms, fecha_mon, hora_mon).Execute()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf CDbl(puerto) = 4 Then
                If Not IsDBNull(rst_sms.Fields("puerto4").Value) Then
                    If Not CStr(rst_sms.Fields("puerto4").Value.ToString) = "" Then
                        If Not IsDBNull(rst_sms.Fields("puerto4").Value) Then
                            If Not CStr(rst_sms.Fields("puerto4").Value.ToString) = "" Then
                                If Not IsDBNull(rst_sms.Fields("num_bits4").Value) Then
                                    If Not CStr(rst_sms.Fields("num_bits4").Value.ToString) = "" Then
                                        If Not IsDBNull(rst_sms.Fields("pariedad4").Value) Then
                                            If Not CStr(rst_sms.Fields("pariedad4").Value.ToString) = "" Then
                                                If Not IsDBNull(rst_sms.Fields("velocidad4").Value) Then
                                                    If Not CStr(rst_sms.Fields("velocidad4").Value.ToString) = "" Then
                                                        If Not IsDBNull(rst_sms.Fields("bits4").Value) Then
                                                            If Not CStr(rst_sms.Fields("bits4").Value.ToString) = "" Then
                                                                comando_sql(dbs, "insert into " & nom_tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, url, num_sms, fecha_mon, hora_mon).Execute()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached after every port branch, including an empty sms_conf, so the local cursor is
        ' released on each path that does not throw.
        rst_sms.Close()
        rst_sms = Nothing
    End Function
    '****************************************************************************************************************************************************************************
    Public Function us_zn1_id(ByVal bus_uszn As Integer, ByVal us_zn As String) As Boolean
        ' True only when us_zn is made of digit characters and its numeric value equals bus_uszn.
        ' "007" matches 7, while "7a" returns False before any conversion.
        Dim cont As Integer
        For cont = 1 To Len(us_zn)
            If Not IsNumeric(Mid(us_zn, cont, 1)) Then
                us_zn1_id = False
                Exit Function
            End If
        Next
        Dim num_uszn As Integer = CInt(us_zn)
        If CDbl(us_zn) = bus_uszn Then
            us_zn1_id = True
        Else
            us_zn1_id = False
        End If
    End Function
    '****************************************************************************************************************************************************************************
    Private Function varios_apertura(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String) As Boolean
        ' Records an opening for one partition. apertura is marked open, the cierre and horario
        ' flags are set to match, pending APNR, RPAP and CINB events are archived and removed, and
        ' the autotest timing restarts for non-synchronous partitions. All four cursors are
        ' created up front so the Catch can close whichever is still open.
        Dim rst_apertura As New Recordset
        Dim rst_cierre As New Recordset
        Dim rst_horario As New Recordset
        Dim rst_autotest As New Recordset
        Try
            rst_apertura.Open(comando_sql(dbs, "select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' Upsert: an existing row gets apertura '1' with fecha_mon and hora_mon; otherwise a
            ' new row is created that also carries the account and partition names.
            If Not rst_apertura.EOF Then
                comando_sql(dbs, "update apertura set apertura = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta, num_part).Execute()
            Else
                comando_sql(dbs, "insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta, num_part, nom_cuenta, particion, fecha_mon, hora_mon).Execute()
            End If
            rst_apertura.Close()
            rst_apertura = Nothing
            ' Only an existing cierre row is touched; an opening never creates one.
            rst_cierre.Open(comando_sql(dbs, "select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_cierre.EOF Then
                comando_sql(dbs, "update cierre set cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta, num_part).Execute()
            End If
            rst_cierre.Close()
            rst_cierre = Nothing
            ' horario holds both flags in one row. They are set to the opened state here and the
            ' reverse in varios_cierre.
            rst_horario.Open(comando_sql(dbs, "select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_horario.EOF Then
                comando_sql(dbs, "update horario set apertura = '1', cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta, num_part).Execute()
            End If
            rst_horario.Close()
            rst_horario = Nothing
            ' elim_tmp copies these codes' pending rows to history before deleting them, and
            ' leaves them in place when the copy does not finish.
            elim_tmp(cuenta, num_part, nom_cuenta, particion, "APNR", "RPAP", "CINB")
            rst_autotest.Open(comando_sql(dbs, "select * from autotest where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_autotest.EOF Then
                If Not IsDBNull(rst_autotest.Fields("sincronico").Value) Then
                    ' Only non-synchronous autotest rows are reset: temp1 returns to '0', and
                    ' hor_ini takes the current local time with fecha_mon as its date.
                    If rst_autotest.Fields("sincronico").Value = False Then
                        comando_sql(dbs, "update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss"), fecha_mon, cuenta, num_part).Execute()
                    End If
                End If
            End If
            rst_autotest.Close()
            rst_autotest = Nothing
        Catch ex As Exception
            ' Each cursor is set to Nothing after its normal close, so the Is Nothing test keeps
            ' the Catch away from a released variable.
            If Not rst_apertura Is Nothing AndAlso rst_apertura.State > 0 Then rst_apertura.Close()
            If Not rst_cierre Is Nothing AndAlso rst_cierre.State > 0 Then rst_cierre.Close()
            If Not rst_horario Is Nothing AndAlso rst_horario.State > 0 Then rst_horario.Close()
            If Not rst_autotest Is Nothing AndAlso rst_autotest.State > 0 Then rst_autotest.Close()
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Function reg_lv1_tmp_id(ByVal cuenta_mst As String, ByVal num_part As String, ByVal particion As String, ByVal nom_cuenta As String, ByVal codigo1 As String, ByVal codigo2 As String, ByVal codigo3 As String) As Boolean
        ' Copies pending rows from temporales into history for up to three event codes of one
        ' partition. Each row keeps its own fecha, hora, receptor and linea and gains a comment of
        ' hora_mon, operador_trn and a system-registration note. codigo2 and codigo3 are skipped
        ' when empty. Any exception, such as a hora or fecha that DateTime.Parse cannot read, ends
        ' the copy early.
        Dim rst_eventos_tem As New Recordset
        Try
            rst_eventos_tem.Open(comando_sql(dbs, "select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst, num_part, codigo1), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rst_eventos_tem.EOF
                ' The English path for the first code writes through hist_dat_id, with a 15-slot
                ' array whose last slot is Nothing. Every other path calls re_hist_dat, with
                ' parsed Date values and an empty classification.
                If idioma = "English" Then
                    If hist_dat_id({CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), CStr(rst_eventos_tem.Fields("hora").Value.ToString), CStr(rst_eventos_tem.Fields("fecha").Value.ToString), hora_mon & " - " & operador_trn & " - Automatic Registration System", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "Sin clacificar", Nothing}) Then

                    End If
                Else
                    re_hist_dat(CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), DateTime.Parse(CStr(rst_eventos_tem.Fields("hora").Value.ToString)), DateTime.Parse(CStr(rst_eventos_tem.Fields("fecha").Value.ToString)), hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "")
                End If
                rst_eventos_tem.MoveNext()
            End While
            ' The same Recordset object is reopened for each code; ADO allows Open again once a
            ' recordset is closed.
            rst_eventos_tem.Close()
            If codigo2 <> "" Then
                rst_eventos_tem.Open(comando_sql(dbs, "Select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst, num_part, codigo2), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_eventos_tem.EOF
                    If idioma = "English" Then
                        If re_hist_dat(CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), DateTime.Parse(CStr(rst_eventos_tem.Fields("hora").Value.ToString)), DateTime.Parse(CStr(rst_eventos_tem.Fields("fecha").Value.ToString)), hora_mon & " - " & operador_trn & " -  Automatic Registration System", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "") Then

                        End If
                    Else
                        re_hist_dat(CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), DateTime.Parse(CStr(rst_eventos_tem.Fields("hora").Value.ToString)), DateTime.Parse(CStr(rst_eventos_tem.Fields("fecha").Value.ToString)), hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "")
                    End If
                    rst_eventos_tem.MoveNext()
                End While
                rst_eventos_tem.Close()
            End If
            ' The third code follows the same rules as the second: each matching row is archived
            ' once through re_hist_dat, whatever the language.
            If codigo3 <> "" Then
                rst_eventos_tem.Open(comando_sql(dbs, "select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst, num_part, codigo3), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rst_eventos_tem.EOF
                    If idioma = "English" Then
                        If re_hist_dat(CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), DateTime.Parse(CStr(rst_eventos_tem.Fields("hora").Value.ToString)), DateTime.Parse(CStr(rst_eventos_tem.Fields("fecha").Value.ToString)), hora_mon & " - " & operador_trn & " -  Automatic Registration System", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "") Then

                        End If
                    Else
                        re_hist_dat(CStr(rst_eventos_tem.Fields("cuenta_mst").Value.ToString), CStr(rst_eventos_tem.Fields("num_part").Value.ToString), CStr(rst_eventos_tem.Fields("codigo").Value.ToString), CStr(rst_eventos_tem.Fields("tipo").Value.ToString), CStr(rst_eventos_tem.Fields("prioridad").Value.ToString), CStr(rst_eventos_tem.Fields("descripcion").Value.ToString), CStr(rst_eventos_tem.Fields("nom_cuenta").Value.ToString), CStr(rst_eventos_tem.Fields("particion").Value.ToString), DateTime.Parse(CStr(rst_eventos_tem.Fields("hora").Value.ToString)), DateTime.Parse(CStr(rst_eventos_tem.Fields("fecha").Value.ToString)), hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", CStr(rst_eventos_tem.Fields("receptor").Value.ToString), CStr(rst_eventos_tem.Fields("linea").Value.ToString), "")
                    End If
                    rst_eventos_tem.MoveNext()
                End While
                rst_eventos_tem.Close()
            End If
            rst_eventos_tem = Nothing
            ' Set only here, after every requested pass, so a pass cut short leaves the result
            ' False.
            reg_lv1_tmp_id = True
        Catch ex As Exception
            If rst_eventos_tem.State > 0 Then rst_eventos_tem.Close()
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Function elim_tmp(ByVal cuenta_mst As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal codigo1 As String, ByVal codigo2 As String, ByVal codigo3 As String) As Boolean
        Try
            ' reg_lv1_tmp_id handles its own errors and is True only when every row was copied to
            ' history; otherwise the rows stay for the next pass.
            If Not reg_lv1_tmp_id(cuenta_mst, num_part, particion, nom_cuenta, codigo1, codigo2, codigo3) Then Exit Function
            ' AND binds tighter than OR, so the condition is three (cuenta_mst, num_part, codigo)
            ' triples joined by OR. Each code is compared as its own parameter.
            comando_sql(dbs, "delete from temporales where cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst, num_part, codigo1, cuenta_mst, num_part, codigo2, cuenta_mst, num_part, codigo3).Execute()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Private Function varios_cierre(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String) As Boolean
        ' Mirror of varios_apertura for a closing: cierre is upserted to '1', apertura and horario
        ' move to the closed state, pending CINR and RPCI events are archived and cleared, and the
        ' non-synchronous autotest timing restarts. Cierre is handled first here, the reverse of
        ' the opening order.
        Dim rst_apertura As New Recordset
        Dim rst_cierre As New Recordset
        Dim rst_horario As New Recordset
        Dim rst_autotest As New Recordset
        Try
            rst_cierre.Open(comando_sql(dbs, "select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_cierre.EOF Then
                comando_sql(dbs, "update cierre set cierre = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta, num_part).Execute()
            Else
                comando_sql(dbs, "insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta, num_part, nom_cuenta, particion, fecha_mon, hora_mon).Execute()
            End If
            rst_cierre.Close()
            rst_cierre = Nothing
            ' Only an existing apertura row is set back to '0'; a closing never creates one.
            rst_apertura.Open(comando_sql(dbs, "select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_apertura.EOF Then
                comando_sql(dbs, "update apertura set apertura = '0' where cuenta_mst = ? and num_part = ?", cuenta, num_part).Execute()
            End If
            rst_apertura.Close()
            rst_apertura = Nothing
            rst_horario.Open(comando_sql(dbs, "select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_horario.EOF Then
                comando_sql(dbs, "update horario set apertura = '0', cierre = '1' where cuenta_mst = ? and num_part = ?", cuenta, num_part).Execute()
            End If
            rst_horario.Close()
            rst_horario = Nothing
            ' Only two codes are archived, because the empty third code skips the third pass in
            ' reg_lv1_tmp_id.
            elim_tmp(cuenta, num_part, nom_cuenta, particion, "CINR", "RPCI", "")
            rst_autotest.Open(comando_sql(dbs, "select * from autotest where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_autotest.EOF Then
                If Not IsDBNull(rst_autotest.Fields("sincronico").Value) Then
                    If rst_autotest.Fields("sincronico").Value = False Then
                        comando_sql(dbs, "update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss"), fecha_mon, cuenta, num_part).Execute()
                    End If
                End If
            End If
            rst_autotest.Close()
            rst_autotest = Nothing
        Catch ex As Exception
            ' Cursors released on the normal path are skipped. rst_autotest is only closed, not
            ' set to Nothing.
            If Not rst_cierre Is Nothing AndAlso rst_cierre.State > 0 Then
                rst_cierre.Close()
                rst_cierre = Nothing
            End If
            If Not rst_apertura Is Nothing AndAlso rst_apertura.State > 0 Then
                rst_apertura.Close()
                rst_apertura = Nothing
            End If
            If Not rst_horario Is Nothing AndAlso rst_horario.State > 0 Then
                rst_horario.Close()
                rst_horario = Nothing
            End If
            If Not rst_autotest Is Nothing AndAlso rst_autotest.State > 0 Then
                rst_autotest.Close()
            End If
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Function cuenta_desh(ByVal cuenta As String, ByVal num_part As String, ByVal codigo As String, ByVal us_zn As String, ByVal canal As String, ByVal receptor As String, ByVal linea As String) As Boolean
        ' Records an event from a disabled account straight into history at priority 9, never into
        ' the pending queue, then resets the non-synchronous autotest timing. The partition row
        ' supplies names when it is found; otherwise the history row carries placeholder names.
        Dim rst_part As New Recordset
        ' Starts as Nothing so the Catch can tell whether the autotest query was reached before
        ' the failure.
        Dim rst_autotest As Recordset = Nothing
        Try
            rst_part.Open(comando_sql(dbs, "select * from particiones where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_part.EOF Then
                ' With a partition found, the English path writes through hist_dat_id and the
                ' other path through re_hist_dat, both with hora_mon and fecha_mon as the event
                ' time.
                If idioma = "English" Then
                    If hist_dat_id({cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Automatic Dispatch System", receptor, linea, "Sin clacificar", Nothing}) Then

                    End If
                Else
                    If re_hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Despacho Automático del Sistema", receptor, linea, "Sin Clacificar") Then

                    End If
                End If
            Else
                If idioma = "English" Then
                    ' No partition row: the history entry uses placeholder names in the chosen
                    ' language and an empty classification.
                    If re_hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Despacho Automático del Sistema", receptor, linea, "") Then

                    End If
                Else
                    re_hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Despacho Automático del Sistema", receptor, linea, "")
                End If
            End If
            rst_part.Close()
            rst_part = Nothing
            ' Created only after the history write, so a failure there leaves rst_autotest as
            ' Nothing for the Catch.
            rst_autotest = New Recordset
            rst_autotest.Open(comando_sql(dbs, "select * from autotest where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_autotest.EOF Then
                If Not IsDBNull(rst_autotest.Fields("sincronico").Value) Then
                    If rst_autotest.Fields("sincronico").Value = False Then
                        comando_sql(dbs, "update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(CDate(Now.ToUniversalTime.ToLocalTime), "HH:mm:ss"), fecha_mon, cuenta, num_part).Execute()
                    End If
                End If
            End If
            rst_autotest.Close()
            rst_autotest = Nothing
        Catch ex As Exception
            If Not rst_part Is Nothing AndAlso rst_part.State > 0 Then
                rst_part.Close()
                rst_part = Nothing
            End If
            If Not rst_autotest Is Nothing AndAlso rst_autotest.State > 0 Then rst_autotest.Close()
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Function event_call(ByVal cuenta As String, ByVal num_part As String, ByVal codigo As String, ByVal us_zn As String, ByVal canal As String, ByVal receptor As String, ByVal linea As String) As Boolean
        ' Handles a caller-ID detection. It resolves the client's station, normalizes the
        ' partition number, and routes disabled accounts to cuenta_desh. Otherwise it writes a
        ' telephone-detection event either to the pending queue or straight to history, depending
        ' on whether the station has a deshabilita_est row. An unknown partition is logged at
        ' priority 3 with placeholder names, and a known one at priority 8 with its names.
        Dim valida_part As Integer
        Dim valida_est As String
        Dim rst_cliente As New Recordset
        Dim rst_desh As New Recordset
        Dim rst_part As New Recordset
        Try
            rst_cliente.Open(comando_sql(dbs, "select cuenta,estacion from cliente where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_cliente.EOF Then
                ' The station number counts only if the client row has one and rst_est, refreshed
                ' with Requery, contains it. Every other case, including a missing client, falls
                ' back to station "0".
                If Not IsDBNull(rst_cliente.Fields("estacion").Value) And Not CStr(rst_cliente.Fields("estacion").Value.ToString) = "" Then
                    rst_est.Requery()
                    rst_est.Find("numero = '" & CStr(rst_cliente.Fields("estacion").Value.ToString) & "'")
                    If rst_est.EOF Then
                        valida_est = "0"
                    Else
                        valida_est = CStr(rst_cliente.Fields("estacion").Value.ToString)
                    End If
                Else
                    valida_est = "0"
                End If
            Else
                valida_est = "0"
            End If
            rst_cliente.Close()
            rst_cliente = Nothing
            ' The string converts to Integer, and partition 0 is treated as 1. So "0" becomes
            ' "001", "3" becomes "003" and "12" becomes "0012"; the prefix is always two zeros,
            ' not a fixed width. A value that does not convert raises, and the Catch ends the call
            ' with nothing written.
            valida_part = num_part
            If valida_part = 0 Then
                valida_part = 1
            End If
            num_part = "00" & valida_part
            ' A row in deshabilitada diverts the whole event to cuenta_desh, and the method
            ' returns after closing this cursor.
            rst_desh.Open(comando_sql(dbs, "select cuenta_mst from deshabilitada where cuenta_mst = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_desh.EOF Then
                cuenta_desh(cuenta, num_part, codigo, us_zn, canal, receptor, linea)
                rst_desh.Close()
                rst_desh = Nothing
                Exit Function
            End If
            rst_desh.Close()
            rst_desh = Nothing
            ' The lookup uses the normalized num_part, so a partition stored as "001" is found for
            ' an incoming "1" or "0".
            rst_part.Open(comando_sql(dbs, "select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst = ? and num_part = ?", cuenta, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rst_part.EOF Then
                rst_des_est = New Recordset
                ' No station row means the event waits in temporales; a row means it skips the
                ' queue and goes straight to history.
                rst_des_est.Open(comando_sql(dbs, "select * from deshabilita_est where numero = ?", valida_est), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rst_des_est.EOF Then
                    If idioma = "English" Then
                        ' Pending row: the code with the channel in parentheses goes in the code
                        ' column and the call-ID text in the description. valida_est ends up in
                        ' the color column of temporales through temp_dat_id.
                        If temp_dat_id(cuenta, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo & " - (" & canal & ")", "CALL ID - " & codigo, num_part, valida_est, "", "", receptor, linea) Then

                        End If
                    Else
                        If temp_dat_id(cuenta, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo & " - (" & canal & ")", "CALL ID - " & codigo, num_part, valida_est, "", "", receptor, linea) Then

                        End If
                    End If
                Else
                    If idioma = "English" Then
                        ' With a deshabilita_est row present, the event is archived at once, with
                        ' a comment stating that no procedure was selected.
                        If hist_dat_id({cuenta, num_part, codigo, "DETECTION PHONE", "3", "CALL ID - " & codigo, "NO FOUND", "NO FOUND", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Automatic Dispatch System - No Procedure Selected Event", receptor, linea, "Sin clacificar", Nothing}) Then

                        End If
                    Else
                        hist_dat_id({cuenta, num_part, codigo, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo, "NO ENCONTRADO", "NO ENCONTRADO", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, "Sin clacificar", Nothing})
                    End If
                End If
                rst_des_est.Close()
            Else
                rst_des_est = New Recordset
                ' Same station check as the unknown-partition branch, but the queued or archived
                ' event carries the partition's own names and priority 8.
                rst_des_est.Open(comando_sql(dbs, "select * from deshabilita_est where numero = ?", valida_est), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rst_des_est.EOF Then
                    If idioma = "English" Then
                        If temp_dat_id(cuenta, CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), "DETECTION PHONE", "8", codigo & " - (" & canal & ")", "CALL ID - " & codigo, num_part, valida_est, "", "", receptor, linea) Then

                        End If
                    Else
                        If temp_dat_id(cuenta, CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), "DETECCION TELEFONICA", "8", codigo & " - (" & canal & ")", "CALL ID - " & codigo, num_part, valida_est, "", "", receptor, linea) Then

                        End If
                    End If
                Else
                    If idioma = "English" Then
                        If hist_dat_id({cuenta, num_part, codigo, "DETECTION PHONE", "8", "CALL ID - " & codigo, CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Automatic Dispatch System - No Procedure Selected Event", receptor, linea, "Sin clacificar", Nothing}) Then

                        End If
                    Else
                        hist_dat_id({cuenta, num_part, codigo, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo, CStr(rst_part.Fields("nom_cuenta").Value.ToString), CStr(rst_part.Fields("particion").Value.ToString), hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " - Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, "Sin clacificar", Nothing})
                    End If
                End If
                rst_des_est.Close()
            End If
            rst_part.Close()
            rst_part = Nothing
        Catch ex As Exception
            ' Cursors released on the normal path are skipped. rst_des_est is the module field, so
            ' it is only closed here, not released.
            If Not rst_desh Is Nothing AndAlso rst_desh.State > 0 Then
                rst_desh.Close()
                rst_desh = Nothing
            End If
            If Not rst_des_est Is Nothing AndAlso rst_des_est.State > 0 Then rst_des_est.Close()
            If Not rst_part Is Nothing AndAlso rst_part.State > 0 Then
                rst_part.Close()
                rst_part = Nothing
            End If
            If Not rst_cliente Is Nothing AndAlso rst_cliente.State > 0 Then
                rst_cliente.Close()
                rst_cliente = Nothing
            End If
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Function hist_cuenta(ByVal fecha As String, ByVal hora As String, ByVal cuenta_mst As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal num_part As String, ByVal codigo As String, ByVal tipo As String, ByVal descricpcion As String) As Boolean
        ' Keeps one summary row per account and partition in hist_cuentas, holding its latest
        ' event. The row is updated in place, or inserted the first time. Codes listed in
        ' val_cuenta_rpt leave the summary untouched, yet the method still returns True; only an
        ' exception leaves it False. So codigo "APNR" skips the write, while any other code
        ' overwrites the previous summary.
        Dim rst_his_cuenta As New Recordset
        Try
            If Not val_cuenta_rpt(codigo) Then
                rst_his_cuenta.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_his_cuenta.EOF Then
                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha, hora, nom_cuenta, particion, codigo, tipo, descricpcion, cuenta_mst, num_part).Execute()
                Else
                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha, hora, cuenta_mst, nom_cuenta, num_part, particion, codigo, tipo, descricpcion).Execute()
                End If
                rst_his_cuenta.Close()
                rst_his_cuenta = Nothing
            End If
            hist_cuenta = True
        Catch ex As Exception
            If Not rst_his_cuenta Is Nothing Then
                If rst_his_cuenta.State > 0 Then rst_his_cuenta.Close()
                rst_his_cuenta = Nothing
            End If
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Private Function val_cuenta_rpt(ByVal text As String) As Boolean
        ' Exact match against seven fixed codes. Any other text, including empty, returns False,
        ' and hist_cuenta then records it.
        If text = "ATNR" Then
            val_cuenta_rpt = True
        ElseIf text = "APNR" Then
            val_cuenta_rpt = True
        ElseIf text = "CINR" Then
            val_cuenta_rpt = True
        ElseIf text = "TIEX" Then
            val_cuenta_rpt = True
        ElseIf text = "CINB" Then
            val_cuenta_rpt = True
        ElseIf text = "INOP" Then
            val_cuenta_rpt = True
        ElseIf text = "CIOP" Then
            val_cuenta_rpt = True
        Else
            val_cuenta_rpt = False
        End If
    End Function
    '****************************************************************************************************************************************************************************
    Public Function temp_dat_id(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal prioridad As Integer, ByVal codigo As String, ByVal descripcion As String, ByVal num_part As String, ByVal num_est As String, ByVal estado As String, ByVal procedimiento As String, ByVal receptor As String, ByVal linea As String) As Boolean
        ' Queues an event as a pending row in temporales. fecha_mon and hora_mon are parsed and
        ' written back as dd/MM/yyyy and HH:mm:ss, the same text that hist_cuenta receives. The
        ' summary update runs in its own Try, so a failure there does not block the pending
        ' insert.
        Dim fecha As Date
        Dim hora As Date
        Try
            ' FormatDateTime returns text, which converts back into the Date variables. A
            ' fecha_mon or hora_mon that cannot be read raises, and the outer Catch skips the
            ' insert.
            fecha = FormatDateTime(CDate(fecha_mon), DateFormat.ShortDate)
            hora = FormatDateTime(CDate(hora_mon), DateFormat.LongTime)
            Try
                hist_cuenta(Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss"), cuenta, nom_cuenta, particion, num_part, codigo, tipo, descripcion)
            Catch ex As Exception

            End Try
            ' num_est goes into the color column. prioridad, an Integer here, is sent back as text
            ' like every other parameter.
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss"), cuenta, nom_cuenta, particion, tipo, CStr(prioridad), codigo, descripcion, num_part, num_est, estado, procedimiento, receptor, linea).Execute()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Private Sub send_url_app_ext_m2(ByVal array_datos_m2 As Object)

        ' Unpacks a positional 16-slot array: slots 0 to 14 are event fields as text, and slot 15
        ' is a numeric index. The same order is sent on as form fields, so callers must keep it.
        Dim fecha As String = array_datos_m2(0)
        Dim hora As String = array_datos_m2(1)
        Dim cuenta As String = array_datos_m2(2)
        Dim nom_cuenta As String = array_datos_m2(3)
        Dim particion As String = array_datos_m2(4)
        Dim tipo As String = array_datos_m2(5)
        Dim prioridad As String = array_datos_m2(6)
        Dim codigo As String = array_datos_m2(7)
        Dim descripcion As String = array_datos_m2(8)
        Dim num_part As String = array_datos_m2(9)
        Dim estacion As String = array_datos_m2(10)
        Dim estado As String = array_datos_m2(11)
        Dim procedimiento As String = array_datos_m2(12)
        Dim receptor As String = array_datos_m2(13)
        Dim linea As String = array_datos_m2(14)
        Dim indice As Double = array_datos_m2(15)
        Try
            Try
                ' These ServicePointManager settings apply to the whole application domain, so
                ' later WebClient requests elsewhere in the process also use TLS 1.2 and the
                ' 100-continue handshake.
                System.Net.ServicePointManager.Expect100Continue = True
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                Dim rst_app_ext As Recordset
                ' A new WebClient per call, built before the configuration is read, so a disabled
                ' or missing address still costs only this allocation.
                Dim postReceiverExt As New System.Net.WebClient()
                Dim postDataExt As New System.Collections.Specialized.NameValueCollection()
                postDataExt.Add("fecha", fecha)
                postDataExt.Add("hora", hora)
                postDataExt.Add("cuenta", cuenta)
                postDataExt.Add("nom_cuenta", nom_cuenta)
                postDataExt.Add("particion", particion)
                postDataExt.Add("tipo", tipo)
                postDataExt.Add("prioridad", prioridad)
                postDataExt.Add("codigo", codigo)
                postDataExt.Add("descripcion", descripcion)
                postDataExt.Add("num_part", num_part)
                postDataExt.Add("estacion", estacion)
                postDataExt.Add("estado", estado)
                postDataExt.Add("procedimiento", procedimiento)
                postDataExt.Add("receptor", receptor)
                postDataExt.Add("linea", linea)
                ' The Double goes through the collection's string parameter, so it is sent in its
                ' text form.
                postDataExt.Add("indice", indice)
                rst_app_ext = New Recordset
                ' Only the first app_ext_web row is used; it supplies the target address and an
                ' enable flag.
                rst_app_ext.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_app_ext.EOF Then
                    If Not IsDBNull(rst_app_ext.Fields("address").Value) AndAlso Not IsDBNull(rst_app_ext.Fields("enable").Value) Then
                        If Not CStr(rst_app_ext.Fields("address").Value.ToString) = "" Then
                            ' The enable text is converted to Boolean, so "True" posts and "False"
                            ' does not. Text that does not convert raises and is logged below.
                            If CStr(rst_app_ext.Fields("enable").Value.ToString) Then
                                ' Set before the post, so it reads True even when the request then
                                ' fails.
                                app_ext_bol = True
                                ' UploadValues sends the collection as a form-encoded POST to the
                                ' stored address and blocks until the response arrives. The reply
                                ' is decoded as UTF-8 and not inspected.
                                Dim responseBytesExt As Object = postReceiverExt.UploadValues(CStr(rst_app_ext.Fields("address").Value.ToString), "POST", postDataExt)
                                Dim responseApExt As String = (New System.Text.UTF8Encoding()).GetString(responseBytesExt)
                            End If
                        End If
                    End If
                End If
                rst_app_ext.Close()
                rst_app_ext = Nothing
            Catch ex As Exception
                ' A failure in the lookup or the post is logged with this label and swallowed. The
                ' outer Catch only clears errors.
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext Tellatra Modulo 1")
                Err.Clear()
            End Try
        Catch ex As Exception
            Err.Clear()
        Finally
        End Try
    End Sub
    ' *************************************************************************************************************************************************************************
    Private Function fecha_format(ByVal fecha As String) As String
        ' Rearranges day/month/year text with slashes into year-month-day with dashes, using the
        ' invariant culture. Any other layout makes ParseExact throw, and hist_dat_id calls this
        ' before its Try, so that exception reaches hist_dat_id's caller.
        fecha_format = Date.ParseExact(fecha, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    '****************************************************************************************************************************************************************************
    Public Function hist_dat_id(ByVal array_hist_dat As Object()) As Boolean
        ' Writes one event into its account's history table in the hst_Tellatra schema. The steps
        ' are: unpack a positional array (slots 0 to 13), normalize date and time, refresh the
        ' hist_cuentas summary, make sure the schema, table and columns exist, look up the
        ' client's cost centre, and insert the row. A failure in the create or insert step
        ' restarts the write through re_hist_dat_id.
        Dim cuenta_m As String = array_hist_dat(0)
        Dim num_part As String = array_hist_dat(1)
        Dim codigo As String = array_hist_dat(2)
        Dim tipo As String = array_hist_dat(3)
        Dim prioridad As String = array_hist_dat(4)
        Dim descripcion As String = array_hist_dat(5)
        Dim nom_cuenta As String = array_hist_dat(6)
        Dim particion As String = array_hist_dat(7)
        Dim hora_d As String = array_hist_dat(8)
        Dim fecha_d As String = array_hist_dat(9)
        Dim comentario As String = array_hist_dat(10)
        Dim receptor As String = array_hist_dat(11)
        Dim linea As String = array_hist_dat(12)
        Dim clacificar As String = array_hist_dat(13)
        ' Both conversions run outside the Try. fecha_d must be dd/MM/yyyy and hora_d must be
        ' readable by DateTime.Parse, or the exception goes to the caller. For example, hora_d
        ' "7:05:09" becomes "07:05:09".
        Dim fecha As String = fecha_format(fecha_d)
        Dim hora As String = Format(DateTime.Parse(hora_d), "HH:mm:ss")
        If Not rst55 Is Nothing Then
            If rst55.State > 0 Then rst55.Close()
        End If
        ' A fresh connection used only for this write. It is passed to carga_db with the schema
        ' name and carries all the DDL and the insert below.
        Dim base_programa As New Connection
        Dim rst12 As Recordset
        Try
            Try
                hist_cuenta(fecha, hora, cuenta_m, nom_cuenta, particion, num_part, codigo, tipo, descripcion)
            Catch ex As Exception

            End Try
            ' From here cuenta_m holds the value returned by val_cuenta. That value names the
            ' table, keys the client lookup, fills cuenta_mst of the inserted row, and is passed
            ' to any restart.
            cuenta_m = val_cuenta(cuenta_m)
            ' One schema holds the history of every account, with one table per account. For
            ' example, cuenta_m "1234" writes to t_1234historia in hst_Tellatra.
            Dim base_cuenta As String = "hst_Tellatra"
inicio:
            Try
                rst12 = New Recordset
                With rst12
                    ' The schema check runs on the separate base_ver connection against the
                    ' schemata table, with the schema name concatenated in. Only when the schema
                    ' is absent is crear_basdat called before carga_db.
                    .Open("select schema_name from schemata WHERE schema_name = '" & base_cuenta & "'", base_ver)
                    If .EOF Then
                        If crear_basdat(base_ver, base_cuenta) Then
                            If carga_db(base_programa, base_cuenta) Then
                            End If
                        End If
                    Else
                        carga_db(base_programa, base_cuenta)
                    End If
                    .Close()
                End With
                rst12 = Nothing
            Catch ex As Exception
                ' A failed check closes or drops both the cursor and base_ver, rebuilds base_ver
                ' through base_datver, and jumps back to inicio. The loop ends only when the check
                ' completes without raising.
                If Not rst12 Is Nothing Then
                    If rst12.State > 0 Then
                        rst12.Close()
                    Else
                        rst12 = Nothing
                    End If
                End If
                Err.Clear()
                If Not base_ver Is Nothing Then
                    If base_ver.State > 0 Then
                        base_ver.Close()
                    Else
                        base_ver = Nothing
                    End If
                End If
                base_datver()
                GoTo inicio
            End Try
            Try
                With base_programa
                    ' Creates the account's table with the full column set when it is missing. id
                    ' serial gives each row its own generated number.
                    .Execute("CREATE TABLE if not exists t_" & cuenta_m & "historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL,hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL,hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL,particion  VARCHAR(25)  NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  text  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,clacificar  VARCHAR(255)  NULL, opr  VARCHAR(255)  NULL, id serial)")
                End With
            Catch ex As Exception
                Err.Clear()
                ' A failed create restarts the whole write through re_hist_dat_id, which calls
                ' hist_dat_id again. When that returns, this call ends here.
                re_hist_dat_id(cuenta_m, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
                ' Only an open connection is closed; the restarted call works on its own
                ' connection.
                If base_programa.State > 0 Then base_programa.Close()
                Exit Function
            End Try
            Try
                ' Each ALTER runs in its own Try. On a table that already has the column the
                ' statement fails and is ignored, while a table created without it gains it, so
                ' the insert below finds these columns.
                base_programa.Execute("alter table t_" & cuenta_m & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                base_programa.Execute("alter table t_" & cuenta_m & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            ' The cost centre comes from the main database through dbs. An account with no client
            ' row gets an empty centro_costos.
            Dim rst_cliente As New Recordset
            Dim cent_cost As String = ""
            rst_cliente.Open(comando_sql(dbs, "select cuenta,cent_cost from cliente where cuenta = ?", cuenta_m), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_cliente.EOF Then
                cent_cost = CStr(rst_cliente.Fields("cent_cost").Value.ToString)
            End If
            rst_cliente.Close()
            rst_cliente = Nothing
            Try
                ' Event time and dispatch time are kept apart. The converted fecha and hora fill
                ' fecha, hora and the organizacion and recepcion pairs, while fecha_mon and
                ' hora_mon fill fecha_d, hora_d and the despacho pair; operador_trn goes into opr.
                comando_sql(base_programa, "insert into t_" & cuenta_m & "historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_m, fecha, prioridad, hora, nom_cuenta, particion, tipo, codigo, descripcion, num_part, hora_mon, fecha_mon, comentario, operador_trn, receptor, linea, clacificar, fecha, hora, fecha, hora, fecha_mon, hora_mon, cent_cost).Execute()
            Catch ex As Exception
                Err.Clear()
                ' The restart runs in full before this call goes on to close its own connection
                ' below.
                re_hist_dat_id(cuenta_m, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
            End Try
            base_programa.Close()
            base_programa = Nothing
        Catch ex As Exception
            Err.Clear()
            ' base_programa may be unopened or already closed at this point, so it is closed only
            ' when State is above zero.
            If base_programa.State > 0 Then
                base_programa.Close()
                base_programa = Nothing
            End If
            ' Any other failure, including the client lookup, also restarts the whole write. A
            ' write that keeps failing is restarted only once.
            re_hist_dat_id(cuenta_m, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
        End Try
    End Function
    '****************************************************************************************************************************************************************************
    Public Sub re_hist_dat_id(ByVal cuenta As String, ByVal num_part As String, ByVal codigo As String, ByVal tipo As String, ByVal prioridad As String, ByVal descripcion As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal hora_d As String, ByVal fecha_d As String, ByVal comentario As String, ByVal receptor As String, ByVal linea As String, ByVal clacificar As String)
        ' Index 14 is Nothing and is never read by hist_dat_id. This is the path used to restart a
        ' failed history write; a restart that fails again is not restarted.
        If hist_reintento Then Exit Sub
        ' The flag is per thread, so writes on other threads keep their own one-restart allowance.
        ' Finally clears it even when hist_dat_id throws, for example on an unreadable fecha_d, so
        ' the next write on this thread may restart again.
        hist_reintento = True
        Try
            ' hora_d and fecha_d are passed on as the original text, so the restarted call repeats
            ' the same conversions and the same summary update.
            hist_dat_id({cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar, Nothing})
        Finally
            hist_reintento = False
        End Try
    End Sub
    '****************************************************************************************************************************************************************************
    Private Function comando_sql(ByVal conexion As Connection, ByVal texto_sql As String, ByVal ParamArray valores() As Object) As Command
        ' Builds an ADO command whose ? markers are filled in order, one parameter per value
        ' given. The command is returned unexecuted: callers either Execute it or pass it as a
        ' recordset source, which then uses the command's connection.
        Dim comando As New Command
        comando.ActiveConnection = conexion
        comando.CommandText = texto_sql
        comando.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Every value is sent as text. Nothing becomes an empty string and anything else goes
            ' through CStr, so numbers and dates arrive in their current-culture string form, and
            ' the database converts them to the column type.
            If Not valor Is Nothing Then texto = CStr(valor)
            ' A variable-length parameter needs a size above zero, so empty text is declared with
            ' size 1. For example, "1234" is declared with size 4.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return comando
    End Function
    '****************************************************************************************************************************************************************************
End Module
