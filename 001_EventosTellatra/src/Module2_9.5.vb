Imports System.IO.Ports
Imports System.Net.Mail
Imports System.Security.Permissions
Imports System.Runtime.InteropServices.Marshal
Imports System.ServiceProcess.ServiceBase
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System.Net.Sockets
Imports System.Data.DataTable
Imports ADODB
Imports System.Globalization.CultureInfo
Imports Microsoft.VisualBasic
Partial Module Module2_9

    ''' <summary>
    ''' The argument is untyped and read by position: 0 account, 1 partition number, 2 account name,
    ''' 3 tag, 4 and 5 latitude and longitude, 6 speed limit, 7 speed, 8 event type, 9 priority, 10
    ''' code, 11 description, 12 partition, 13 priority description, 14 code description. It needs
    ''' at least 15 elements, or these reads throw to the caller before any Try below is reached.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m9)
        Dim cuenta = array_send_sms_msj_whats_gps_m9(0)
        Dim num_partition = array_send_sms_msj_whats_gps_m9(1)
        Dim nom_cuenta = array_send_sms_msj_whats_gps_m9(2)
        Dim tag = array_send_sms_msj_whats_gps_m9(3)
        Dim latitud = array_send_sms_msj_whats_gps_m9(4)
        Dim longitud = array_send_sms_msj_whats_gps_m9(5)
        Dim limite_speed = array_send_sms_msj_whats_gps_m9(6)
        Dim speed = array_send_sms_msj_whats_gps_m9(7)
        Dim tipo = array_send_sms_msj_whats_gps_m9(8)
        Dim prioridad = array_send_sms_msj_whats_gps_m9(9)
        Dim codigo = array_send_sms_msj_whats_gps_m9(10)
        Dim descripcion = array_send_sms_msj_whats_gps_m9(11)
        Dim particion = array_send_sms_msj_whats_gps_m9(12)
        Dim desc_prioridad = array_send_sms_msj_whats_gps_m9(13)
        Dim desc_codigo = array_send_sms_msj_whats_gps_m9(14)

        Dim url As String = ""
        Dim geolocalizacion As String = ""
        ' The recordset variables are reused across the sections; each inner one is opened and
        ' closed inside a single loop pass, so a section may reuse a variable only after the
        ' earlier block has closed it.
        Dim rs_sebin_5 As Recordset
        Dim rec_correo_config_gprs_t_7 As Recordset
        Dim rec_correo_config_gprs_t_8 As Recordset
        Dim rec_correo_config_gprs_t_9 As Recordset
        Dim rec_correo_config_gprs_t_10 As Recordset
        Dim rec_correo_config_gprs_t_11 As Recordset
        ' The time is converted to UTC and back to local time; the inserts format it with the
        ' dd/MM/yyyy pattern, so only its date part reaches the queue tables.
        Dim fecha_actual As Date = Now
        fecha_actual = fecha_actual.ToUniversalTime()
        Dim fecha_envio As Date = fecha_actual.ToLocalTime()

        ' The clock value comes from the same read of Now. The inserts format hora_envio as
        ' HH:mm:ss, so only its time part is stored: 14:05:09 becomes the text 14:05:09.
        Dim hora_envio As Date = fecha_actual.ToLocalTime()

        'ENVIO DE CORREO   
        If latitud <> "" And longitud <> "" Then
            geolocalizacion = borra_space(latitud & "," & longitud)
            url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(geolocalizacion).ToString()
        End If

        ' Tag-level email: each recipient configured for this account and tag is queued only if it
        ' is also enabled for this event type.
        Try

            'Obtengo los mails
            rs_sebin_5 = New Recordset
            ' Each row is one email recipient for the account and tag; its id links it to the
            ' per-type table and its mail column is the address queued.
            rs_sebin_5.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_sebin_5.EOF
                'recorro si recorro la primera recorro la segunda fijate si existe la llave
                rec_correo_config_gprs_t_7 = New Recordset
                ' A recipient is enabled for the event only when a row matches the tag, the
                ' recipient id and the event type. An empty result skips that recipient without
                ' error.
                rec_correo_config_gprs_t_7.Open("select * from correos_tag_gprs_tipo where tag = '" & texto_sql_m9(tag) & "' and id_mail = '" & texto_sql_m9(rs_sebin_5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rec_correo_config_gprs_t_7.EOF = False Then
                    ' The email is not sent here. A row is written to the correos queue, and the
                    ' description is composed as descripcion - desc_codigo - (desc_prioridad), so
                    ' Exceso, Velocidad and Alta give Exceso - Velocidad - (Alta).
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql_m9(cuenta) & "','" & texto_sql_m9(nom_cuenta) & "','" & texto_sql_m9(particion) & "','" & texto_sql_m9(tipo) & "','" & texto_sql_m9(prioridad) & "','" & texto_sql_m9(codigo) & "','" & texto_sql_m9(descripcion & " - " & desc_codigo & " - (" & desc_prioridad & ")") & "','" & texto_sql_m9(num_partition) & "','" & texto_sql_m9(url.ToString) & "','" & texto_sql_m9(rs_sebin_5.Fields("mail").Value.ToString) & "','" & Format(fecha_envio, "dd/MM/yyyy") & "','" & Format(hora_envio, "HH:mm:ss") & "')")
                End If
                ' The per-recipient recordset is closed before the outer cursor advances, because
                ' the variable is given a new Recordset on the next pass.
                rec_correo_config_gprs_t_7.Close()
                rs_sebin_5.MoveNext()
            Loop
            rs_sebin_5.Close()
        Catch ex As Exception
            ' Any failure stops the rest of the email recipients for this event. It is
            ' logged, its open recordsets are closed, and the SMS section below still runs.
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rec_correo_config_gprs_t_7 IsNot Nothing AndAlso rec_correo_config_gprs_t_7.State > 0 Then rec_correo_config_gprs_t_7.Close()
            If rs_sebin_5 IsNot Nothing AndAlso rs_sebin_5.State > 0 Then rs_sebin_5.Close()
        End Try

        'ENVIO DE SMS
        Try
            'Obtengo el sms
            rs_sebin_5 = New Recordset
            ' Tag-level SMS uses the same two-step lookup as email: the recipients come from the
            ' tag configuration, and each must be enabled for the event type.
            rs_sebin_5.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_sebin_5.EOF
                'recorro si recorro la primera recorro la segunda fijate si existe la llave
                rec_correo_config_gprs_t_8 = New Recordset
                rec_correo_config_gprs_t_8.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & texto_sql_m9(tag) & "' and id_sms = '" & texto_sql_m9(rs_sebin_5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rec_correo_config_gprs_t_8.EOF = False Then
                    ' SMS recipients are handed to sms_msj rather than inserted here, with the
                    ' number and port from the configuration row. The description uses the form
                    ' descripcion - (desc_codigo - (desc_prioridad), which differs from the email
                    ' text.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & desc_codigo & " - (" & desc_prioridad & ")", num_partition, rs_sebin_5.Fields("num_sms").Value.ToString, rs_sebin_5.Fields("puerto").Value.ToString, url.ToString)
                End If
                rec_correo_config_gprs_t_8.Close()
                rs_sebin_5.MoveNext()
            Loop
            rs_sebin_5.Close()
        Catch ex As Exception
            Err.Clear()
            ' The log context names the channel (Correo, SMS, Whats and the group variants)
            ' followed by the account and event fields, so a logged failure can be traced to its
            ' section.
            Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rec_correo_config_gprs_t_8 IsNot Nothing AndAlso rec_correo_config_gprs_t_8.State > 0 Then rec_correo_config_gprs_t_8.Close()
            If rs_sebin_5 IsNot Nothing AndAlso rs_sebin_5.State > 0 Then rs_sebin_5.Close()
        End Try


        'WHATSAPP
        Try
            'Obtengo el sms
            rs_sebin_5 = New Recordset
            ' Tag-level WhatsApp and Telegram share one configuration table, and the send_telegram
            ' and send_whatsapp columns on each row choose the service.
            rs_sebin_5.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_sebin_5.EOF
                ' num_sms holds the service name written to the service column, not a phone
                ' number. It is reset for every recipient so one row's flags never carry over to
                ' the next.
                Dim num_sms As String
                num_sms = ""
                ' A flag counts only when its text is exactly True; DBNull or any other value
                ' leaves the service unchanged.
                If IsDBNull(rs_sebin_5.Fields("send_telegram").Value) = False Then
                    If rs_sebin_5.Fields("send_telegram").Value.ToString <> "" AndAlso rs_sebin_5.Fields("send_telegram").Value.ToString = "True" Then
                        num_sms = "Telegram"
                    End If
                End If
                ' WhatsApp is checked after Telegram, so a row with both flags set is queued as
                ' Whatsapp; a row with neither flag is queued with an empty service.
                If IsDBNull(rs_sebin_5.Fields("send_whatsapp").Value) = False Then
                    If rs_sebin_5.Fields("send_whatsapp").Value.ToString <> "" AndAlso rs_sebin_5.Fields("send_whatsapp").Value.ToString = "True" Then
                        num_sms = "Whatsapp"
                    End If
                End If 'recorro si recorro la primera recorro la segunda fijate si existe la llave
                rec_correo_config_gprs_t_10 = New Recordset
                ' This is the same per-type gate as for email, keyed on id_sms in the WhatsApp
                ' type table.
                rec_correo_config_gprs_t_10.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & texto_sql_m9(tag) & "' and id_sms = '" & texto_sql_m9(rs_sebin_5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rec_correo_config_gprs_t_10.EOF = False Then
                    ' The row goes to the whats_msj queue with the recipient number in num_sms1.
                    ' num_sms is added without quoting because it can only be Telegram, Whatsapp
                    ' or empty. carga_db_app is then called once for each queued recipient, so
                    ' three matching recipients give three calls.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql_m9(cuenta) & "','" & texto_sql_m9(nom_cuenta) & "','" & texto_sql_m9(particion) & "','" & texto_sql_m9(tipo) & "','" & texto_sql_m9(prioridad) & "','" & texto_sql_m9(codigo) & "','" & texto_sql_m9(descripcion & " - (" & desc_codigo & " - (" & desc_prioridad & ")") & "','" & texto_sql_m9(num_partition) & "','" & texto_sql_m9(url.ToString) & "','" & Format(fecha_envio, "dd/MM/yyyy") & "','" & Format(hora_envio, "HH:mm:ss") & "','" & texto_sql_m9(rs_sebin_5.Fields("num_sms").Value.ToString) & "','" & num_sms & "')")
                    'Cargo la DB_APP para enviar al telefono
                    carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_partition, particion, tipo)
                End If
                rec_correo_config_gprs_t_10.Close()
                rs_sebin_5.MoveNext()
            Loop
            rs_sebin_5.Close()
        Catch ex As Exception
            ' A failure stops the remaining WhatsApp recipients for this event; group delivery
            ' below still runs.
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rec_correo_config_gprs_t_10 IsNot Nothing AndAlso rec_correo_config_gprs_t_10.State > 0 Then rec_correo_config_gprs_t_10.Close()
            If rs_sebin_5 IsNot Nothing AndAlso rs_sebin_5.State > 0 Then rs_sebin_5.Close()
        End Try

        'CARGO LOS GRUPOS
        Try
            rs_sebin_5 = New Recordset
            ' The join returns every group in which this account is listed as cuenta_mst. The
            ' nombre column of each group is the key for all three group configuration lookups
            ' below.
            rs_sebin_5.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql_m9(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_sebin_5.EOF
                'CORREOS
                Try
                    'Obtengo los mails
                    rec_correo_config_gprs_t_9 = New Recordset
                    ' Group email recipients are found by group name alone, not by account or tag.
                    rec_correo_config_gprs_t_9.Open("select * from correos_group_conf where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rec_correo_config_gprs_t_9.EOF
                        'recorro si recorro la primera recorro la segunda fijate si existe la llave
                        rec_correo_config_gprs_t_7 = New Recordset
                        ' A group recipient still has to be enabled for this event type in the
                        ' group's own type table.
                        rec_correo_config_gprs_t_7.Open("select * from correos_group_tipo where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql_m9(rec_correo_config_gprs_t_9.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rec_correo_config_gprs_t_7.EOF = False Then
                            'Busco el tag
                            rec_correo_config_gprs_t_10 = New Recordset
                            ' Group email is also gated on the account having at least one email
                            ' configuration row for this tag. If there is none, group members get
                            ' nothing for this event.
                            rec_correo_config_gprs_t_10.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rec_correo_config_gprs_t_10.EOF = False Then
                                ' The group email description uses the nombre of the first tag
                                ' configuration row in place of desc_codigo, for example Exceso -
                                ' Ruta Norte - (Alta), and the address comes from the group
                                ' recipient row.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql_m9(cuenta) & "','" & texto_sql_m9(nom_cuenta) & "','" & texto_sql_m9(particion) & "','" & texto_sql_m9(tipo) & "','" & texto_sql_m9(prioridad) & "','" & texto_sql_m9(codigo) & "','" & texto_sql_m9(descripcion & " - " & rec_correo_config_gprs_t_10.Fields("nombre").Value.ToString & " - (" & desc_prioridad & ")") & "','" & texto_sql_m9(num_partition) & "','" & texto_sql_m9(url.ToString) & "','" & texto_sql_m9(rec_correo_config_gprs_t_9.Fields("mail").Value.ToString) & "','" & Format(fecha_envio, "dd/MM/yyyy") & "','" & Format(hora_envio, "HH:mm:ss") & "')")
                            End If
                            rec_correo_config_gprs_t_10.Close()
                        End If
                        rec_correo_config_gprs_t_7.Close()
                        rec_correo_config_gprs_t_9.MoveNext()
                    Loop
                    ' Group recipients are closed here only after every group member has been
                    ' processed.
                    rec_correo_config_gprs_t_9.Close()
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_correo_config_gprs_t_10 IsNot Nothing AndAlso rec_correo_config_gprs_t_10.State > 0 Then rec_correo_config_gprs_t_10.Close()
                    If rec_correo_config_gprs_t_7 IsNot Nothing AndAlso rec_correo_config_gprs_t_7.State > 0 Then rec_correo_config_gprs_t_7.Close()
                    If rec_correo_config_gprs_t_9 IsNot Nothing AndAlso rec_correo_config_gprs_t_9.State > 0 Then rec_correo_config_gprs_t_9.Close()
                End Try

                'SMS
                Try
                    'Obtengo el sms
                    rec_correo_config_gprs_t_8 = New Recordset
                    rec_correo_config_gprs_t_8.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rec_correo_config_gprs_t_8.EOF
                        'recorro si recorro la primera recorro la segunda fijate si existe la llave
                        rec_correo_config_gprs_t_11 = New Recordset
                        ' Group SMS follows the email pattern: the group recipient must be enabled
                        ' for the event type.
                        rec_correo_config_gprs_t_11.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m9(rec_correo_config_gprs_t_8.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rec_correo_config_gprs_t_11.EOF = False Then
                            rec_correo_config_gprs_t_10 = New Recordset
                            ' The tag's SMS configuration only has to exist and supply its nombre;
                            ' the number and port still come from the group recipient.
                            rec_correo_config_gprs_t_10.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rec_correo_config_gprs_t_10.EOF = False Then
                                ' The description uses the form descripcion - (nombre -
                                ' (desc_prioridad). The message goes through sms_msj, like
                                ' tag-level SMS, instead of being inserted here.
                                sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & rec_correo_config_gprs_t_10.Fields("nombre").Value.ToString & " - (" & desc_prioridad & ")", num_partition, rec_correo_config_gprs_t_8.Fields("num_sms").Value.ToString, rec_correo_config_gprs_t_8.Fields("puerto").Value.ToString, url.ToString)
                            End If
                            rec_correo_config_gprs_t_10.Close()
                        End If
                        rec_correo_config_gprs_t_11.Close()
                        rec_correo_config_gprs_t_8.MoveNext()
                    Loop
                    rec_correo_config_gprs_t_8.Close()
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_correo_config_gprs_t_10 IsNot Nothing AndAlso rec_correo_config_gprs_t_10.State > 0 Then rec_correo_config_gprs_t_10.Close()
                    If rec_correo_config_gprs_t_11 IsNot Nothing AndAlso rec_correo_config_gprs_t_11.State > 0 Then rec_correo_config_gprs_t_11.Close()
                    If rec_correo_config_gprs_t_8 IsNot Nothing AndAlso rec_correo_config_gprs_t_8.State > 0 Then rec_correo_config_gprs_t_8.Close()
                End Try

                'WHATSAPP
                Try
                    'Obtengo el sms
                    rec_correo_config_gprs_t_9 = New Recordset
                    ' Group WhatsApp recipients come from the group table, and their own flags
                    ' decide Telegram or WhatsApp exactly as for tag recipients.
                    rec_correo_config_gprs_t_9.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rec_correo_config_gprs_t_9.EOF
                        ' The service is reset for every group member, and WhatsApp again wins
                        ' when both flags are True.
                        Dim num_sms As String
                        num_sms = ""
                        If IsDBNull(rec_correo_config_gprs_t_9.Fields("send_telegram").Value) = False Then
                            If rec_correo_config_gprs_t_9.Fields("send_telegram").Value.ToString <> "" AndAlso rec_correo_config_gprs_t_9.Fields("send_telegram").Value.ToString = "True" Then
                                num_sms = "Telegram"
                            End If
                        End If
                        If IsDBNull(rec_correo_config_gprs_t_9.Fields("send_whatsapp").Value) = False Then
                            If rec_correo_config_gprs_t_9.Fields("send_whatsapp").Value.ToString <> "" AndAlso rec_correo_config_gprs_t_9.Fields("send_whatsapp").Value.ToString = "True" Then
                                num_sms = "Whatsapp"
                            End If
                        End If
                        'recorro si recorro la primera recorro la segunda fijate si existe la llave
                        rec_correo_config_gprs_t_7 = New Recordset
                        ' The group recipient must be enabled for this event type before the tag
                        ' check runs.
                        rec_correo_config_gprs_t_7.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql_m9(rs_sebin_5.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m9(rec_correo_config_gprs_t_9.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rec_correo_config_gprs_t_7.EOF = False Then
                            'Obtengo el tag
                            rec_correo_config_gprs_t_10 = New Recordset
                            ' Like group email and SMS, this requires at least one WhatsApp
                            ' configuration row for the account and tag, and it takes the row's
                            ' nombre for the description.
                            rec_correo_config_gprs_t_10.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta) & "' and tag = '" & texto_sql_m9(tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rec_correo_config_gprs_t_10.EOF = False Then
                                ' The queued number comes from the group recipient row.
                                ' carga_db_app again runs once for each inserted row, so an event
                                ' reaching both a tag recipient and a group recipient calls it
                                ' twice.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql_m9(cuenta) & "','" & texto_sql_m9(nom_cuenta) & "','" & texto_sql_m9(particion) & "','" & texto_sql_m9(tipo) & "','" & texto_sql_m9(prioridad) & "','" & texto_sql_m9(codigo) & "','" & texto_sql_m9(descripcion & " - (" & rec_correo_config_gprs_t_10.Fields("nombre").Value.ToString & " - (" & desc_prioridad & ")") & "','" & texto_sql_m9(num_partition) & "','" & texto_sql_m9(url.ToString) & "','" & Format(fecha_envio, "dd/MM/yyyy") & "','" & Format(hora_envio, "HH:mm:ss") & "','" & texto_sql_m9(rec_correo_config_gprs_t_9.Fields("num_sms").Value.ToString) & "','" & num_sms & "')")
                                'Cargo la DB_APP para enviar al telefono
                                carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_partition, particion, tipo)
                            End If
                            rec_correo_config_gprs_t_10.Close()

                        End If
                        rec_correo_config_gprs_t_7.Close()
                        rec_correo_config_gprs_t_9.MoveNext()
                    Loop
                    rec_correo_config_gprs_t_9.Close()
                Catch ex As Exception

                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_correo_config_gprs_t_10 IsNot Nothing AndAlso rec_correo_config_gprs_t_10.State > 0 Then rec_correo_config_gprs_t_10.Close()
                    If rec_correo_config_gprs_t_7 IsNot Nothing AndAlso rec_correo_config_gprs_t_7.State > 0 Then rec_correo_config_gprs_t_7.Close()
                    If rec_correo_config_gprs_t_9 IsNot Nothing AndAlso rec_correo_config_gprs_t_9.State > 0 Then rec_correo_config_gprs_t_9.Close()
                End Try
                ' The outer group cursor advances only after all three group channels have
                ' finished for the current group.
                rs_sebin_5.MoveNext()

            Loop
            rs_sebin_5.Close()
        Catch ex As Exception
            ' This catch handles failures in the group query itself or in advancing through the
            ' groups. Those failures end group delivery for the whole event, while per-channel
            ' failures were already logged above.
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rs_sebin_5 IsNot Nothing AndAlso rs_sebin_5.State > 0 Then rs_sebin_5.Close()
        End Try

    End Sub

End Module
