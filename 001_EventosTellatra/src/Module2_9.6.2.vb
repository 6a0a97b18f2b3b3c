' Fans one tracked-device event out to its configured notification channels. The caller passes a
' 15-element array that send_sms_msj_whats_group_gps unpacks. The event is then matched in two
' passes: first against the e-mail, SMS and messaging recipients configured for the event's
' account and tag, then against the recipients of every group the account belongs to. Matching
' recipients produce rows in the correos and whats_msj tables, or a call to sms_msj. All passes
' share one map link and one timestamp. Each pass sits in its own Try block, so a failing pass is
' logged and the later ones still run.
Imports System.IO.Ports
Imports System.Timers
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Reflection

Partial Module Module2_9
    ''' <summary>
    ''' Turns a field into text for the hand-built SQL literals below. Nothing and DBNull become an
    ''' empty string. Any other value goes through CStr, and each single quote is doubled, so it's
    ''' becomes it''s and the text stays inside its quoted literal. A value that CStr cannot convert
    ''' throws, and that exception reaches the caller's Catch.
    ''' </summary>
    Private Function texto_sql_m9(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return Replace(CStr(valor), "'", "''")
    End Function

    ''' <summary>
    ''' The argument is late-bound and indexed from 0 to 14, so the caller must supply at least 15
    ''' entries in the order unpacked below. The Sub returns nothing. Its effects are database
    ''' inserts, sms_msj and carga_db_app calls, and errors_log entries for any pass that fails.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m9 As Object)
        ' The positional meaning of each index is fixed only by these assignments. Index 13 and
        ' index 14 feed the description text, and indexes 4 and 5 feed the map link.
        Dim cuenta_sel_m9_0 As Object = array_send_sms_msj_whats_gps_m9(0)
        Dim num_part_sel_m9_1 As Object = array_send_sms_msj_whats_gps_m9(1)
        Dim nom_cuenta_sel_m9_2 As Object = array_send_sms_msj_whats_gps_m9(2)
        Dim tag_sel_m9_3 As Object = array_send_sms_msj_whats_gps_m9(3)
        Dim latitud_sel_m9_4 As Object = array_send_sms_msj_whats_gps_m9(4)
        Dim longitud_sel_m9_5 As Object = array_send_sms_msj_whats_gps_m9(5)
        Dim velocidad_m9_6 As Object = array_send_sms_msj_whats_gps_m9(6)
        Dim orientacion_m9_7 As Object = array_send_sms_msj_whats_gps_m9(7)
        Dim tipo_m9_8 As Object = array_send_sms_msj_whats_gps_m9(8)
        Dim prioridad_sel_m9_9 As Object = array_send_sms_msj_whats_gps_m9(9)
        Dim codigo_sel_m9_10 As Object = array_send_sms_msj_whats_gps_m9(10)
        Dim descrip_sel_m9_11 As Object = array_send_sms_msj_whats_gps_m9(11)
        Dim particion_sel_m9_12 As Object = array_send_sms_msj_whats_gps_m9(12)
        Dim direc_v_m9_13 As Object = array_send_sms_msj_whats_gps_m9(13)
        Dim nombre_m9_14 As Object = array_send_sms_msj_whats_gps_m9(14)

        ' These recordsets are reused across passes. Their names, not their roles, tie each Catch
        ' block to the recordsets it may need to close.
        Dim recordset44 As ADODB.Recordset
        Dim recordset45 As ADODB.Recordset
        Dim recordset46 As ADODB.Recordset
        Dim recordset47 As ADODB.Recordset


        ' Stays empty when either coordinate is missing, so the url column gets '' and sms_msj
        ' gets an empty link.
        Dim ffff_maps As String = ""

        Dim lat_lon As String = ""

        Dim recordset48 As ADODB.Recordset
        Dim recordset49 As ADODB.Recordset
        Dim recordset50 As ADODB.Recordset
        Dim recordset51 As ADODB.Recordset
        ' Both values come from the same instant. Every row inserted by one call therefore carries
        ' an identical fecha and hora, even if the loops take time.
        Dim dia_msj As Date
        Dim hora_msj As Date
        ' Converting to UTC and back to local yields the current local time.
        dia_msj = Now.ToUniversalTime.ToLocalTime
        hora_msj = dia_msj


        ' Both coordinates must be non-empty for a link to be built. The comparison is late-bound
        ' on Object values.
        If latitud_sel_m9_4 <> "" And longitud_sel_m9_5 <> "" Then
            lat_lon = borra_space(latitud_sel_m9_4 & "," & longitud_sel_m9_5)
            ' The borra_space result is escaped with Uri.EscapeDataString before it becomes the q
            ' parameter, so the comma between latitude and longitude is sent as %2C.
            ffff_maps = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat_lon).ToString
        End If


        ' First pass: direct e-mail recipients configured for this account and tag.
        Try

            recordset46 = New ADODB.Recordset
            ' Each configured e-mail recipient for this account and tag is notified only if a
            ' tipo row links its id to this event type.
            recordset46.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' One correos row may be written per matching recipient, so duplicate configuration
            ' rows produce duplicate e-mails.
            Do While recordset46.EOF = False

                recordset47 = New ADODB.Recordset
                ' The recipient's id is used as id_mail. This links the per-recipient
                ' configuration row to the event types it accepts.
                recordset47.Open("select * from correos_tag_gprs_tipo where tag = '" & texto_sql_m9(tag_sel_m9_3) & "' and id_mail = '" & texto_sql_m9(recordset46.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If recordset47.EOF = False Then

                    ' Builds the description as "descrip - nombre - (direc)", for example
                    ' "Panic - Truck 7 - (Main St)".
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql_m9(cuenta_sel_m9_0) & "','" & texto_sql_m9(nom_cuenta_sel_m9_2) & "','" & texto_sql_m9(particion_sel_m9_12) & "','" & texto_sql_m9(tipo_m9_8) & "','" & texto_sql_m9(prioridad_sel_m9_9) & "','" & texto_sql_m9(codigo_sel_m9_10) & "','" & texto_sql_m9(descrip_sel_m9_11 & " - " & nombre_m9_14 & " - (" & direc_v_m9_13 & ")") & "','" & texto_sql_m9(num_part_sel_m9_1) & "','" & texto_sql_m9(ffff_maps.ToString) & "','" & texto_sql_m9(recordset46.Fields("mail").Value.ToString) & "','" & Format(dia_msj, "dd/MM/yyyy") & "','" & Format(hora_msj, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)

                End If
                ' The inner recordset is opened and closed once per outer row. Skipping this Close
                ' would leave an open recordset that the next iteration overwrites.
                recordset47.Close()
                recordset46.MoveNext()
            Loop
            recordset46.Close()

        Catch ex As Exception
            ' Clears the legacy Err object as well as logging. The log context repeats the event's
            ' key fields so the failing event can be identified.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Correo" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
            ' The State > 0 checks let this cleanup run whether the failure happened before,
            ' during or after either Open, without calling Close on a recordset that is not open.
            If recordset47 IsNot Nothing AndAlso recordset47.State > 0 Then recordset47.Close()
            If recordset46 IsNot Nothing AndAlso recordset46.State > 0 Then recordset46.Close()
        End Try

        ' Second pass: direct SMS recipients. These are not queued through an insert here. They
        ' are handed straight to sms_msj along with each recipient's number and port.
        Try


            recordset50 = New ADODB.Recordset
            recordset50.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While recordset50.EOF = False

                recordset49 = New ADODB.Recordset
                ' The tipo table is keyed by id_sms, which takes the configuration row's id, the
                ' same way id_mail does for e-mail.
                recordset49.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & texto_sql_m9(tag_sel_m9_3) & "' and id_sms = '" & texto_sql_m9(recordset50.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If recordset49.EOF = False Then

                    ' The description is built from descrip, nombre and direc. The recipient's
                    ' num_sms and puerto columns and the map link are passed as the final
                    ' arguments.
                    sms_msj(cuenta_sel_m9_0, nom_cuenta_sel_m9_2, particion_sel_m9_12, tipo_m9_8, prioridad_sel_m9_9, codigo_sel_m9_10, descrip_sel_m9_11 & " - (" & nombre_m9_14 & " - (" & direc_v_m9_13 & ")", num_part_sel_m9_1, recordset50.Fields("num_sms").Value.ToString, recordset50.Fields("puerto").Value.ToString, ffff_maps.ToString)

                End If
                recordset49.Close()
                recordset50.MoveNext()
            Loop
            recordset50.Close()

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs SMS" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
            If recordset49 IsNot Nothing AndAlso recordset49.State > 0 Then recordset49.Close()
            If recordset50 IsNot Nothing AndAlso recordset50.State > 0 Then recordset50.Close()
        End Try

        ' Third pass: messaging recipients. Each match inserts a whats_msj row tagged with the
        ' chosen service.
        Try

            recordset48 = New ADODB.Recordset
            recordset48.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While recordset48.EOF = False

                ' Resets for every recipient, so one row's service never carries over to the next.
                ' If neither flag is the string True, the row is inserted with an empty service.
                Dim service As String = ""
                If Not IsDBNull(recordset48.Fields("send_telegram").Value) Then
                    If recordset48.Fields("send_telegram").Value.ToString <> "" Then
                        If recordset48.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If
                ' This check runs after the Telegram check, so a row with both flags True ends up
                ' as Whatsapp.
                If Not IsDBNull(recordset48.Fields("send_whatsapp").Value) Then
                    If recordset48.Fields("send_whatsapp").Value.ToString <> "" Then
                        If recordset48.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If
                End If

                recordset51 = New ADODB.Recordset
                ' This table also uses the id_sms column, filled here with the id from
                ' whats_msj_tag_gprs_conf.
                recordset51.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & texto_sql_m9(tag_sel_m9_3) & "' and id_sms = '" & texto_sql_m9(recordset48.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If recordset51.EOF = False Then
                    ' num_sms from the configuration row is stored as num_sms1. service is
                    ' concatenated without texto_sql_m9, and it only ever holds one of the three
                    ' fixed strings set above.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql_m9(cuenta_sel_m9_0) & "','" & texto_sql_m9(nom_cuenta_sel_m9_2) & "','" & texto_sql_m9(particion_sel_m9_12) & "','" & texto_sql_m9(tipo_m9_8) & "','" & texto_sql_m9(prioridad_sel_m9_9) & "','" & texto_sql_m9(codigo_sel_m9_10) & "','" & texto_sql_m9(descrip_sel_m9_11 & " - (" & nombre_m9_14 & " - (" & direc_v_m9_13 & ")") & "','" & texto_sql_m9(num_part_sel_m9_1) & "','" & texto_sql_m9(ffff_maps.ToString) & "','" & Format(dia_msj, "dd/MM/yyyy") & "','" & Format(hora_msj, "HH:mm:ss") & "','" & texto_sql_m9(recordset48.Fields("num_sms").Value.ToString) & "','" & service & "')", , ADODB.CommandTypeEnum.adCmdText)

                    ' Called once for each whats_msj row inserted, with the event's raw fields
                    ' rather than the composed description.
                    carga_db_app(codigo_sel_m9_10, descrip_sel_m9_11, cuenta_sel_m9_0, nom_cuenta_sel_m9_2, num_part_sel_m9_1, particion_sel_m9_12, tipo_m9_8)

                End If
                recordset51.Close()
                recordset48.MoveNext()
            Loop
            recordset48.Close()


        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Whats" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
            If recordset51 IsNot Nothing AndAlso recordset51.State > 0 Then recordset51.Close()
            If recordset48 IsNot Nothing AndAlso recordset48.State > 0 Then recordset48.Close()
        End Try

        ' Fourth pass: group recipients. Any exception not caught by the inner blocks, such as a
        ' failure opening or moving recordset44, ends the group loop for every remaining group.
        Try

            recordset44 = New ADODB.Recordset
            ' Joins each group with its membership rows and keeps the groups whose cuenta_mst is
            ' this account. A group appears once per matching membership row.
            recordset44.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While recordset44.EOF = False

                ''------------------------correos_group
                Try


                    ' Each channel for a group has its own Try block. A failure in one group's
                    ' e-mail handling still lets that group's SMS and messaging handling run, and
                    ' lets the next group run.
                    recordset46 = New ADODB.Recordset
                    recordset46.Open("select * from correos_group_conf where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While recordset46.EOF = False

                        recordset47 = New ADODB.Recordset
                        ' Group recipients are matched by the group's nombre plus the recipient's
                        ' id and the event type, mirroring the tag-based lookup in the first pass.
                        recordset47.Open("select * from correos_group_tipo where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql_m9(recordset46.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If recordset47.EOF = False Then

                            recordset45 = New ADODB.Recordset
                            ' A group recipient is notified only when the account and tag also
                            ' have at least one direct e-mail configuration row. That row supplies
                            ' the nombre used in the description.
                            recordset45.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If recordset45.EOF = False Then

                                ' The description uses nombre from the first tag-configuration row
                                ' instead of index 14. The address comes from the group recipient
                                ' in recordset46.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql_m9(cuenta_sel_m9_0) & "','" & texto_sql_m9(nom_cuenta_sel_m9_2) & "','" & texto_sql_m9(particion_sel_m9_12) & "','" & texto_sql_m9(tipo_m9_8) & "','" & texto_sql_m9(prioridad_sel_m9_9) & "','" & texto_sql_m9(codigo_sel_m9_10) & "','" & texto_sql_m9(descrip_sel_m9_11 & " - " & recordset45.Fields("nombre").Value.ToString & " - (" & direc_v_m9_13 & ")") & "','" & texto_sql_m9(num_part_sel_m9_1) & "','" & texto_sql_m9(ffff_maps.ToString) & "','" & texto_sql_m9(recordset46.Fields("mail").Value.ToString) & "','" & Format(dia_msj, "dd/MM/yyyy") & "','" & Format(hora_msj, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)

                            End If
                            ' Closed only inside the matched branch, because recordset45 is opened
                            ' only there.
                            recordset45.Close()
                        End If
                        recordset47.Close()
                        recordset46.MoveNext()
                    Loop
                    recordset46.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
                    If recordset45 IsNot Nothing AndAlso recordset45.State > 0 Then recordset45.Close()
                    If recordset47 IsNot Nothing AndAlso recordset47.State > 0 Then recordset47.Close()
                    If recordset46 IsNot Nothing AndAlso recordset46.State > 0 Then recordset46.Close()
                End Try

                ' Group SMS follows the same pattern: the group recipient must accept the event
                ' type, and the account and tag must have a direct SMS configuration row.
                Try


                    recordset50 = New ADODB.Recordset
                    recordset50.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While recordset50.EOF = False

                        recordset49 = New ADODB.Recordset
                        recordset49.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m9(recordset50.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If recordset49.EOF = False Then

                            recordset45 = New ADODB.Recordset
                            ' Only the existence of this row and its nombre are used. The number
                            ' and port still come from the group's own configuration in
                            ' recordset50.
                            recordset45.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If recordset45.EOF = False Then

                                ' Unlike the direct SMS pass, the name in the description comes
                                ' from recordset45 rather than from index 14.
                                sms_msj(cuenta_sel_m9_0, nom_cuenta_sel_m9_2, particion_sel_m9_12, tipo_m9_8, prioridad_sel_m9_9, codigo_sel_m9_10, descrip_sel_m9_11 & " - (" & recordset45.Fields("nombre").Value.ToString & " - (" & direc_v_m9_13 & ")", num_part_sel_m9_1, recordset50.Fields("num_sms").Value.ToString, recordset50.Fields("puerto").Value.ToString, ffff_maps.ToString)

                            End If
                            recordset45.Close()
                        End If
                        recordset49.Close()
                        recordset50.MoveNext()
                    Loop
                    recordset50.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
                    If recordset45 IsNot Nothing AndAlso recordset45.State > 0 Then recordset45.Close()
                    If recordset49 IsNot Nothing AndAlso recordset49.State > 0 Then recordset49.Close()
                    If recordset50 IsNot Nothing AndAlso recordset50.State > 0 Then recordset50.Close()
                End Try


                ' Group messaging applies the same two conditions as group e-mail and group SMS,
                ' and derives service per recipient exactly as in the third pass.
                Try

                    recordset48 = New ADODB.Recordset
                    recordset48.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While recordset48.EOF = False

                        ' Whatsapp again takes precedence when both flags are True, because its
                        ' check runs second.
                        Dim service As String = ""
                        If Not IsDBNull(recordset48.Fields("send_telegram").Value) Then
                            If recordset48.Fields("send_telegram").Value.ToString <> "" Then
                                If recordset48.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(recordset48.Fields("send_whatsapp").Value) Then
                            If recordset48.Fields("send_whatsapp").Value.ToString <> "" Then
                                If recordset48.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        recordset51 = New ADODB.Recordset
                        recordset51.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql_m9(recordset44.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m9(recordset48.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m9(tipo_m9_8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If recordset51.EOF = False Then

                            recordset45 = New ADODB.Recordset
                            ' The insert goes ahead only if the account and tag also have a direct
                            ' messaging configuration row. That row's nombre goes into the
                            ' description.
                            recordset45.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql_m9(cuenta_sel_m9_0) & "' and tag = '" & texto_sql_m9(tag_sel_m9_3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If recordset45.EOF = False Then

                                ' The number in num_sms1 comes from the group recipient in
                                ' recordset48, not from the tag-configuration row.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql_m9(cuenta_sel_m9_0) & "','" & texto_sql_m9(nom_cuenta_sel_m9_2) & "','" & texto_sql_m9(particion_sel_m9_12) & "','" & texto_sql_m9(tipo_m9_8) & "','" & texto_sql_m9(prioridad_sel_m9_9) & "','" & texto_sql_m9(codigo_sel_m9_10) & "','" & texto_sql_m9(descrip_sel_m9_11 & " - (" & recordset45.Fields("nombre").Value.ToString & " - (" & direc_v_m9_13 & ")") & "','" & texto_sql_m9(num_part_sel_m9_1) & "','" & texto_sql_m9(ffff_maps.ToString) & "','" & Format(dia_msj, "dd/MM/yyyy") & "','" & Format(hora_msj, "HH:mm:ss") & "','" & texto_sql_m9(recordset48.Fields("num_sms").Value.ToString) & "','" & service & "')", , ADODB.CommandTypeEnum.adCmdText)

                                ' As in the third pass, each inserted whats_msj row is followed by
                                ' one carga_db_app call with the raw event fields.
                                carga_db_app(codigo_sel_m9_10, descrip_sel_m9_11, cuenta_sel_m9_0, nom_cuenta_sel_m9_2, num_part_sel_m9_1, particion_sel_m9_12, tipo_m9_8)

                            End If
                            recordset45.Close()
                        End If
                        recordset51.Close()
                        recordset48.MoveNext()
                    Loop
                    recordset48.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
                    If recordset45 IsNot Nothing AndAlso recordset45.State > 0 Then recordset45.Close()
                    If recordset51 IsNot Nothing AndAlso recordset51.State > 0 Then recordset51.Close()
                    If recordset48 IsNot Nothing AndAlso recordset48.State > 0 Then recordset48.Close()
                End Try

                ' Advances to the next group only after all three channel blocks have run, whether
                ' they succeeded or logged an error.
                recordset44.MoveNext()
            Loop
            recordset44.Close()


        Catch ex As Exception
            ' Only recordset44 is closed here. The inner recordsets were already closed by their
            ' own blocks or by their own Catch cleanup.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - SendSmsWhatsGroupGprs Grupos" & cuenta_sel_m9_0 & " - " & nom_cuenta_sel_m9_2 & " num_part: " & num_part_sel_m9_1 & " codigo: " & codigo_sel_m9_10 & " particion:" & particion_sel_m9_12 & " descrip: " & descrip_sel_m9_11)
            If recordset44 IsNot Nothing AndAlso recordset44.State > 0 Then recordset44.Close()
        End Try

    End Sub


End Module
