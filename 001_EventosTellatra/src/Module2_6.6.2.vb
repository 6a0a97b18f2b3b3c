' Takes one positional event array, builds an optional map link from its latitude and longitude,
' and queues notifications for every matching recipient row in the database. Recipients are looked
' up in two passes, first the account-and-tag configuration tables and then the configuration
' tables of each group the account belongs to, each pass covering email, SMS and messaging-app
' rows. Every channel runs in its own Try block, so a failure is logged with the event's context
' and the next channel still runs. Values are spliced into SQL text through sql_texto, and all
' inserts share one captured date and time.
Imports System.ServiceProcess
Imports ADODB

Partial Module Module2_6

    ''' <summary>
    ''' Concatenating with "" turns Nothing into an empty string before quotes are doubled, so the
    ''' result can sit inside a '...' SQL literal; for example O'Brien becomes O''Brien.
    ''' </summary>
    Private Function sql_texto(ByVal valor As Object) As String
        Return Replace("" & valor, "'", "''")
    End Function

    ''' <summary>
    ''' Reads its inputs by position, so callers must pass at least fifteen elements in this exact
    ''' order; index 3 (tag) and index 8 (tipo) filter every lookup below, while the account in
    ''' index 0 picks both the tag rows and the groups.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m6)
        Dim cuenta = array_send_sms_msj_whats_gps_m6(0)
        Dim num_ab = array_send_sms_msj_whats_gps_m6(1)
        Dim nombre_cuenta = array_send_sms_msj_whats_gps_m6(2)
        Dim tag = array_send_sms_msj_whats_gps_m6(3)
        Dim latitud = array_send_sms_msj_whats_gps_m6(4)
        Dim longitud = array_send_sms_msj_whats_gps_m6(5)
        Dim cod_evento = array_send_sms_msj_whats_gps_m6(6)
        Dim des_evento = array_send_sms_msj_whats_gps_m6(7)
        Dim tipo = array_send_sms_msj_whats_gps_m6(8)
        Dim prioridad = array_send_sms_msj_whats_gps_m6(9)
        Dim codigo = array_send_sms_msj_whats_gps_m6(10)
        Dim descripcion = array_send_sms_msj_whats_gps_m6(11)
        Dim particion = array_send_sms_msj_whats_gps_m6(12)
        Dim des_evento1 = array_send_sms_msj_whats_gps_m6(13)
        Dim des_evento_deltag = array_send_sms_msj_whats_gps_m6(14)
        ' Declared at method scope rather than inside each Try, so the Catch blocks can still see
        ' and close whatever is open; the same variables are reused by the group pass further
        ' down.
        Dim rs, rs1, rs2, rs3 As ADODB.Recordset
        Dim url_gps = ""
        Dim url_gps1 As String = ""
        Dim rsx1, rsx2, rsx3, rsx4 As ADODB.Recordset
        Dim fecha1, hora1 As Date
        ' Converting to UTC and back yields local time again. Date and time come from one read of
        ' Now and are stored as text in the dd/MM/yyyy and HH:mm:ss forms.
        Dim ahora As Date = Now
        ahora = ahora.ToUniversalTime
        ' fecha1 and hora1 hold the same full timestamp; only the Format patterns used in the
        ' inserts split it into a date part and a time part.
        fecha1 = ahora.ToLocalTime
        hora1 = ahora.ToLocalTime
        ' Both coordinates must be non-empty, otherwise url_gps stays "" and every row and message
        ' below carries an empty url.
        If latitud <> "" And longitud <> "" Then
            url_gps1 = borra_space(latitud & "," & longitud)
            url_gps = ("https://www.google.com/maps?q=" + System.Uri.EscapeDataString(url_gps1).ToString)
        End If
        Try
            rs2 = New ADODB.Recordset
            ' Each row found here is one email recipient configured for this account and tag; with
            ' no rows, the loop is skipped and no email is queued.
            rs2.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs2.EOF <> True
                rs1 = New ADODB.Recordset
                ' Only the existence of a row matters (EOF check), so a recipient gets one insert
                ' per event however many tipo rows match.
                rs1.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_mail = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs1.EOF <> True Then
                    ' The description is composed as descripcion - des_evento_deltag -
                    ' (des_evento1); for example "Alarma", "Puerta", "Abierta" gives "Alarma -
                    ' Puerta - (Abierta)". The mail column takes the address from the current
                    ' configuration row.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(nombre_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion & " - " & des_evento_deltag & " - (" & des_evento1 & ")") & "','" & sql_texto(num_ab) & "','" & sql_texto(url_gps.ToString) & "','" & sql_texto(rs2.Fields("mail").Value.ToString) & "','" & Format(fecha1, "dd/MM/yyyy") & "','" & Format(hora1, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                End If
                ' A new rs1 is created on every pass, so the previous one is closed before moving
                ' to the next configuration row.
                rs1.Close()
                rs2.MoveNext()
            Loop
            rs2.Close()
        Catch ex As Exception
            ' Resets the legacy VB Err object as well, so no error state remains for the later
            ' blocks.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            ' State > 0 means the recordset is still open; a recordset closed normally on an
            ' earlier pass is skipped, so Close is not called twice.
            If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
            If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
        End Try
        Try
            rsx2 = New ADODB.Recordset
            rsx2.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rsx2.EOF <> True
                rsx1 = New ADODB.Recordset
                ' Same gating as the email pass: the configuration row must have a tipo row for
                ' this tag and tipo.
                rsx1.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rsx2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsx1.EOF <> True Then
                    ' SMS rows are not inserted here; sms_msj gets the number and port of the
                    ' configuration row plus the map link. This description is built as
                    ' "descripcion - (deltag - (des_evento1)", unlike the email format.
                    sms_msj(cuenta, nombre_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & des_evento_deltag & " - (" & des_evento1 & ")", num_ab, rsx2.Fields("num_sms").Value.ToString, rsx2.Fields("puerto").Value.ToString, url_gps.ToString)
                End If
                rsx1.Close()
                rsx2.MoveNext()
            Loop
            rsx2.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rsx1 IsNot Nothing AndAlso rsx1.State > 0 Then rsx1.Close()
            If rsx2 IsNot Nothing AndAlso rsx2.State > 0 Then rsx2.Close()
        End Try
        Try
            rsx3 = New ADODB.Recordset
            rsx3.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rsx3.EOF <> True
                Dim msj_whats = ""
                ' The service label defaults to "". A non-null send_telegram field whose text is
                ' exactly "True" sets it to "Telegram".
                If IsDBNull(rsx3.Fields("send_telegram").Value) = False Then
                    If rsx3.Fields("send_telegram").Value.ToString <> "" Then
                        If rsx3.Fields("send_telegram").Value.ToString = "True" Then
                            msj_whats = "Telegram"
                        End If
                    End If
                End If
                ' send_whatsapp is checked second, so when both flags are "True" the label ends up
                ' as "Whatsapp"; if both are null or not "True", an empty service is stored.
                If IsDBNull(rsx3.Fields("send_whatsapp").Value) = False Then
                    If rsx3.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rsx3.Fields("send_whatsapp").Value.ToString = "True" Then
                            msj_whats = "Whatsapp"
                        End If
                    End If
                End If
                rs3 = New ADODB.Recordset
                rs3.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rsx3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs3.EOF <> True Then
                    ' The recipient number goes into num_sms1 and the chosen label into service,
                    ' one row per matching configuration row.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(nombre_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion & " - (" & des_evento_deltag & " - (" & des_evento1 & ")") & "','" & sql_texto(num_ab) & "','" & sql_texto(url_gps.ToString) & "','" & Format(fecha1, "dd/MM/yyyy") & "','" & Format(hora1, "HH:mm:ss") & "','" & sql_texto(rsx3.Fields("num_sms").Value.ToString) & "','" & sql_texto(msj_whats) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                    ' Gets the plain descripcion, not the composed text stored in whats_msj, and
                    ' runs once for each row inserted.
                    carga_db_app(codigo, descripcion, cuenta, nombre_cuenta, num_ab, particion, tipo)
                End If
                rs3.Close()
                rsx3.MoveNext()
            Loop
            rsx3.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
            If rsx3 IsNot Nothing AndAlso rsx3.State > 0 Then rsx3.Close()
        End Try
        Try
            rs = New ADODB.Recordset
            ' Joins groups to their membership rows so that each result is a group containing this
            ' account; the group's nombre is then the key for all group configuration tables.
            rs.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs.EOF <> True
                ' A Try per channel inside the group loop, so an email failure for one group still
                ' lets its SMS and messaging passes and the later groups run.
                Try
                    rs2 = New ADODB.Recordset
                    rs2.Open("select * from correos_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs2.EOF <> True
                        rs1 = New ADODB.Recordset
                        rs1.Open("select * from correos_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs1.EOF <> True Then
                            rsx4 = New ADODB.Recordset
                            ' Group email is sent only if the account also has at least one email
                            ' row for this tag. The nombre of that first row replaces
                            ' des_evento_deltag in the description.
                            rsx4.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rsx4.EOF <> True Then
                                ' The mail address comes from the group configuration row rs2, not
                                ' from the tag row in rsx4.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(nombre_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion & " - " & rsx4.Fields("nombre").Value.ToString & " - (" & des_evento1 & ")") & "','" & sql_texto(num_ab) & "','" & sql_texto(url_gps.ToString) & "','" & sql_texto(rs2.Fields("mail").Value.ToString) & "','" & Format(fecha1, "dd/MM/yyyy") & "','" & Format(hora1, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            End If
                            ' rsx4 is reopened for every matching group recipient, so it is closed
                            ' inside the If that opened it.
                            rsx4.Close()
                        End If
                        rs1.Close()
                        rs2.MoveNext()
                    Loop
                    rs2.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    ' rsx4 may hold a recordset left over from an earlier pass, so the State check
                    ' guards against closing it twice.
                    If rsx4 IsNot Nothing AndAlso rsx4.State > 0 Then rsx4.Close()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                End Try
                Try
                    rsx2 = New ADODB.Recordset
                    rsx2.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rsx2.EOF <> True
                        rsx1 = New ADODB.Recordset
                        rsx1.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rsx2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rsx1.EOF <> True Then
                            rsx4 = New ADODB.Recordset
                            ' Same gate for SMS: the account needs an SMS tag row for this tag,
                            ' and its nombre goes into the text.
                            rsx4.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rsx4.EOF <> True Then
                                ' Number and port come from the group row rsx2; the description
                                ' follows the same bracket pattern as the tag-level SMS.
                                sms_msj(cuenta, nombre_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & rsx4.Fields("nombre").Value.ToString & " - (" & des_evento1 & ")", num_ab, rsx2.Fields("num_sms").Value.ToString, rsx2.Fields("puerto").Value.ToString, url_gps.ToString)
                            End If
                            rsx4.Close()
                        End If
                        rsx1.Close()
                        rsx2.MoveNext()
                    Loop
                    rsx2.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rsx4 IsNot Nothing AndAlso rsx4.State > 0 Then rsx4.Close()
                    If rsx1 IsNot Nothing AndAlso rsx1.State > 0 Then rsx1.Close()
                    If rsx2 IsNot Nothing AndAlso rsx2.State > 0 Then rsx2.Close()
                End Try
                Try
                    rsx3 = New ADODB.Recordset
                    rsx3.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rsx3.EOF <> True
                        Dim msj_whats = ""
                        ' Same label rule as the tag-level pass: WhatsApp wins over Telegram when
                        ' both are "True".
                        If IsDBNull(rsx3.Fields("send_telegram").Value) = False Then
                            If rsx3.Fields("send_telegram").Value.ToString <> "" Then
                                If rsx3.Fields("send_telegram").Value.ToString = "True" Then
                                    msj_whats = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rsx3.Fields("send_whatsapp").Value) = False Then
                            If rsx3.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rsx3.Fields("send_whatsapp").Value.ToString = "True" Then
                                    msj_whats = "Whatsapp"
                                End If
                            End If
                        End If
                        rs3 = New ADODB.Recordset
                        rs3.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rsx3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs3.EOF <> True Then
                            rsx4 = New ADODB.Recordset
                            ' Group messaging rows are queued only if the account has a messaging
                            ' tag row for this tag.
                            rsx4.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rsx4.EOF <> True Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(nombre_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion & " - (" & rsx4.Fields("nombre").Value.ToString & " - (" & des_evento1 & ")") & "','" & sql_texto(num_ab) & "','" & sql_texto(url_gps.ToString) & "','" & Format(fecha1, "dd/MM/yyyy") & "','" & Format(hora1, "HH:mm:ss") & "','" & sql_texto(rsx3.Fields("num_sms").Value.ToString) & "','" & sql_texto(msj_whats) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                ' As at tag level, carga_db_app runs once for each group messaging
                                ' row inserted.
                                carga_db_app(codigo, descripcion, cuenta, nombre_cuenta, num_ab, particion, tipo)
                            End If
                            rsx4.Close()
                        End If
                        rs3.Close()
                        rsx3.MoveNext()
                    Loop
                    rsx3.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rsx4 IsNot Nothing AndAlso rsx4.State > 0 Then rsx4.Close()
                    If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                    If rsx3 IsNot Nothing AndAlso rsx3.State > 0 Then rsx3.Close()
                End Try
                ' Moves to the next group only after all three channel passes for the current
                ' group have finished or been logged.
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & nombre_cuenta & " num_part: " & num_ab & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            ' The outer Catch handles failures in opening or walking the group list itself.
            ' Recordsets opened inside the channel passes are closed by their own inner Catch
            ' blocks.
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try
    End Sub

End Module
