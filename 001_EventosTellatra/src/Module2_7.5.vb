Partial Module Module2_7
    ''' <summary>
    ''' Fans one alarm event out to every configured recipient in four independent stages:
    ''' account-level e-mail, SMS and WhatsApp/Telegram rows for the event's tag, then the same
    ''' three channels for each group the account belongs to. Each stage has its own Try, so a
    ''' database failure is logged and the next stage still runs. Rows are only queued in correos
    ''' and whats_msj or handed to sms_msj; nothing is delivered here.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m7)
        ' The argument is a positional array of at least 15 entries, in the order the caller uses.
        ' These reads sit outside any Try, so a short array throws to the caller before anything
        ' is queued.
        Dim cuenta As Object = array_send_sms_msj_whats_gps_m7(0)
        Dim num_part As Object = array_send_sms_msj_whats_gps_m7(1)
        Dim nom_cuenta As Object = array_send_sms_msj_whats_gps_m7(2)
        Dim evt_tag As Object = array_send_sms_msj_whats_gps_m7(3)
        Dim longitud As Object = array_send_sms_msj_whats_gps_m7(4)
        Dim latitud As Object = array_send_sms_msj_whats_gps_m7(5)
        Dim response_string As Object = array_send_sms_msj_whats_gps_m7(6)
        Dim dato_extra As Object = array_send_sms_msj_whats_gps_m7(7)
        Dim tipo As Object = array_send_sms_msj_whats_gps_m7(8)
        Dim prioridad As Object = array_send_sms_msj_whats_gps_m7(9)
        Dim codigo As Object = array_send_sms_msj_whats_gps_m7(10)
        Dim alarma As Object = array_send_sms_msj_whats_gps_m7(11)
        Dim particion As Object = array_send_sms_msj_whats_gps_m7(12)
        Dim nom_responsable As Object = array_send_sms_msj_whats_gps_m7(13)
        Dim zona As Object = array_send_sms_msj_whats_gps_m7(14)
        ' Every stage reuses these recordset variables and opens a fresh one with New before each
        ' use.
        Dim auxrec, auxrec1, auxrec2, auxrec3 As ADODB.Recordset
        Dim url_gps As String = ""
        Dim ulocation As String = ""
        Dim rate, rate1, rate2, rate3 As ADODB.Recordset
        Dim mail_message As String
        ' fecha and hora come from one read of Now, converted to UTC and back with
        ' ToLocalTime. When written they are formatted as dd/MM/yyyy and HH:mm:ss, so only
        ' the day and the clock time reach the queued rows, and every row of one event shares
        ' them.
        Dim date_fecha As Date = Now
        date_fecha = date_fecha.ToUniversalTime
        Dim fecha As Date = date_fecha.ToLocalTime
        Dim hora As Date = date_fecha.ToLocalTime
        ' A map link is built only when both coordinates are non-empty; otherwise url_gps stays
        ' empty and every row stores an empty url. Longitude goes first: longitud "-58.38" and
        ' latitud "-34.60" give q=-58.38%2C-34.60, because EscapeDataString encodes the comma.
        If longitud <> "" And latitud <> "" Then
            ulocation = borra_space(longitud & "," & latitud)
            url_gps = "https://www.google.com/maps?q=" & Uri.EscapeDataString(ulocation).ToString
        End If

        ' Account e-mail stage. Each correos_tag_gprs_conf row for this account and tag is one
        ' recipient. It gets a row only if correos_tag_gprs_tipo lists the event tipo for that
        ' recipient's id, and that second query serves only as an existence test.
        Try
            rate1 = New ADODB.Recordset
            rate1.Open(comando_m7("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            While rate1.EOF = False
                rate2 = New ADODB.Recordset
                rate2.Open(comando_m7("select * from correos_tag_gprs_tipo where tag = ? and id_mail = ? and tipo = ?", evt_tag, rate1.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                If rate2.EOF = False Then
                    mail_message = "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"
                    ' The description joins alarm, zone and responsible: alarma "Panic", zona "Z1"
                    ' and nom_responsable "R1" give "Panic - Z1 - (R1)". There is one insert per
                    ' matching recipient, so duplicate conf rows queue duplicate e-mails.
                    comando_m7(mail_message, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - " & zona & " - (" & nom_responsable & ")", num_part, url_gps.ToString, rate1.Fields("mail").Value.ToString, Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss")).Execute()
                End If
                rate2.Close()
                rate1.MoveNext()
            End While
            rate1.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
            If rate2 IsNot Nothing AndAlso rate2.State > 0 Then rate2.Close()
            If rate1 IsNot Nothing AndAlso rate1.State > 0 Then rate1.Close()
        End Try

        ' The SMS stage mirrors the e-mail one, but each match is passed to sms_msj with the
        ' recipient's num_sms and puerto instead of being inserted here.
        Try
            rate = New ADODB.Recordset
            rate.Open(comando_m7("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            While rate.EOF = False
                auxrec1 = New ADODB.Recordset
                auxrec1.Open(comando_m7("select * from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", evt_tag, rate.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                If auxrec1.EOF = False Then
                    ' This description wraps differently from the e-mail one: the same values give
                    ' "Panic - (Z1 - (R1)".
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - (" & zona & " - (" & nom_responsable & ")", num_part, rate.Fields("num_sms").Value.ToString, rate.Fields("puerto").Value.ToString, url_gps.ToString)
                End If
                auxrec1.Close()
                rate.MoveNext()
            End While
            rate.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
            If auxrec1 IsNot Nothing AndAlso auxrec1.State > 0 Then auxrec1.Close()
            If rate IsNot Nothing AndAlso rate.State > 0 Then rate.Close()
        End Try


        ' WhatsApp/Telegram stage. Every whats_msj_tag_gprs_conf row is checked against
        ' whats_msj_tag_gprs_tipo by id and tipo, and each match is inserted into whats_msj with
        ' the recipient's num_sms.
        Try
            rate3 = New ADODB.Recordset
            rate3.Open(comando_m7("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            While rate3.EOF = False
                ' A NULL, empty or non-"True" flag is ignored. send_whatsapp is checked last, so a
                ' row with both flags True is queued as "Whatsapp", and a row with neither is
                ' queued with an empty service.
                Dim mycelwhats_service As String = ""
                If IsDBNull(rate3.Fields("send_telegram").Value) = False Then
                    If rate3.Fields("send_telegram").Value.ToString <> "" Then
                        If rate3.Fields("send_telegram").Value.ToString = "True" Then
                            mycelwhats_service = "Telegram"
                        End If
                    End If
                End If
                If IsDBNull(rate3.Fields("send_whatsapp").Value) = False Then
                    If rate3.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rate3.Fields("send_whatsapp").Value.ToString = "True" Then
                            mycelwhats_service = "Whatsapp"
                        End If
                    End If
                End If
                auxrec2 = New ADODB.Recordset
                auxrec2.Open(comando_m7("select * from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", evt_tag, rate3.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                If auxrec2.EOF = False Then
                    mail_message = "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    comando_m7(mail_message, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - (" & zona & " - (" & nom_responsable & ")", num_part, url_gps.ToString, Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss"), rate3.Fields("num_sms").Value.ToString, mycelwhats_service).Execute()
                    ' carga_db_app runs once per queued whats_msj row, so several matching
                    ' recipients call it several times for the same event.
                    carga_db_app(codigo, alarma, cuenta, nom_cuenta, num_part, particion, tipo)
                End If
                auxrec2.Close()
                rate3.MoveNext()
            End While
            rate3.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
            If auxrec2 IsNot Nothing AndAlso auxrec2.State > 0 Then auxrec2.Close()
            If rate3 IsNot Nothing AndAlso rate3.State > 0 Then rate3.Close()
        End Try



        '//////////////////groups///////////////////////////////////////
        Try
            ' Group stage. The join yields one row per group in which this account is cuenta_mst,
            ' and the group's nombre keys every group table below. This outer Try covers only the
            ' group query and its iteration; an error there abandons the remaining groups.
            auxrec = New ADODB.Recordset
            auxrec.Open(comando_m7("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            While auxrec.EOF = False
                ' Each channel has its own Try inside the loop. A failing e-mail lookup for one
                ' group still lets that group's SMS and WhatsApp stages, and all later groups,
                ' run.
                Try
                    rate1 = New ADODB.Recordset
                    ' Recipients come from the group's conf table and tipo filter, keyed by group
                    ' name and recipient id rather than by account and tag.
                    rate1.Open(comando_m7("select * from correos_group_conf where grupo = ?", auxrec.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                    While rate1.EOF = False
                        rate2 = New ADODB.Recordset
                        rate2.Open(comando_m7("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", auxrec.Fields("nombre").Value.ToString, rate1.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                        If rate2.EOF = False Then
                            ' A group recipient is queued only if the account also has at least
                            ' one account-level conf row for this tag in the same channel. The
                            ' first such row's nombre takes the zone's place in the description,
                            ' and only one row is queued per group recipient however many tag rows
                            ' exist.
                            auxrec3 = New ADODB.Recordset
                            auxrec3.Open(comando_m7("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                            If auxrec3.EOF = False Then
                                mail_message = "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"
                                comando_m7(mail_message, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - " & auxrec3.Fields("nombre").Value.ToString & " - (" & nom_responsable & ")", num_part, url_gps.ToString, rate1.Fields("mail").Value.ToString, Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss")).Execute()
                            End If
                            auxrec3.Close()
                        End If
                        rate2.Close()
                        rate1.MoveNext()
                    End While
                    rate1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
                    If auxrec3 IsNot Nothing AndAlso auxrec3.State > 0 Then auxrec3.Close()
                    If rate2 IsNot Nothing AndAlso rate2.State > 0 Then rate2.Close()
                    If rate1 IsNot Nothing AndAlso rate1.State > 0 Then rate1.Close()
                End Try
                Try
                    rate = New ADODB.Recordset
                    rate.Open(comando_m7("select * from sms_msj_group_conf where grupo = ?", auxrec.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                    While rate.EOF = False
                        auxrec1 = New ADODB.Recordset
                        auxrec1.Open(comando_m7("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", auxrec.Fields("nombre").Value.ToString, rate.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                        If auxrec1.EOF = False Then
                            ' This is the same gate as for group e-mails, checked against
                            ' sms_msj_tag_gprs_conf. The phone number and port still come from the
                            ' group row in rate.
                            auxrec3 = New ADODB.Recordset
                            auxrec3.Open(comando_m7("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                            If auxrec3.EOF = False Then
                                sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - (" & auxrec3.Fields("nombre").Value.ToString & " - (" & nom_responsable & ")", num_part, rate.Fields("num_sms").Value.ToString, rate.Fields("puerto").Value.ToString, url_gps.ToString)
                            End If
                            auxrec3.Close()
                        End If
                        auxrec1.Close()
                        rate.MoveNext()
                    End While
                    rate.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
                    If auxrec3 IsNot Nothing AndAlso auxrec3.State > 0 Then auxrec3.Close()
                    If auxrec1 IsNot Nothing AndAlso auxrec1.State > 0 Then auxrec1.Close()
                    If rate IsNot Nothing AndAlso rate.State > 0 Then rate.Close()
                End Try
                Try
                    rate3 = New ADODB.Recordset
                    rate3.Open(comando_m7("select * from whats_msj_group_conf where grupo = ?", auxrec.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                    While rate3.EOF = False
                        ' Flags resolve as in the account stage: WhatsApp wins over Telegram, and
                        ' neither flag leaves the service empty.
                        Dim mycelwhats_service As String = ""
                        If IsDBNull(rate3.Fields("send_telegram").Value) = False Then
                            If rate3.Fields("send_telegram").Value.ToString <> "" Then
                                If rate3.Fields("send_telegram").Value.ToString = "True" Then
                                    mycelwhats_service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rate3.Fields("send_whatsapp").Value) = False Then
                            If rate3.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rate3.Fields("send_whatsapp").Value.ToString = "True" Then
                                    mycelwhats_service = "Whatsapp"
                                End If
                            End If
                        End If
                        auxrec2 = New ADODB.Recordset
                        auxrec2.Open(comando_m7("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", auxrec.Fields("nombre").Value.ToString, rate3.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                        If auxrec2.EOF = False Then
                            ' As with the other group channels, this checks the account's
                            ' whats_msj_tag_gprs_conf rows for this tag. num_sms and service still
                            ' come from the group row.
                            auxrec3 = New ADODB.Recordset
                            auxrec3.Open(comando_m7("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, evt_tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
                            If auxrec3.EOF = False Then
                                mail_message = "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)"
                                comando_m7(mail_message, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, alarma & " - (" & auxrec3.Fields("nombre").Value.ToString & " - (" & nom_responsable & ")", num_part, url_gps.ToString, Format(fecha, "dd/MM/yyyy"), Format(hora, "HH:mm:ss"), rate3.Fields("num_sms").Value.ToString, mycelwhats_service).Execute()
                                ' This call also happens once per queued group row, so an event
                                ' that reaches both account and group recipients calls
                                ' carga_db_app more than once.
                                carga_db_app(codigo, alarma, cuenta, nom_cuenta, num_part, particion, tipo)
                            End If
                            auxrec3.Close()
                        End If
                        auxrec2.Close()
                        rate3.MoveNext()
                    End While
                    rate3.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
                    If auxrec3 IsNot Nothing AndAlso auxrec3.State > 0 Then auxrec3.Close()
                    If auxrec2 IsNot Nothing AndAlso auxrec2.State > 0 Then auxrec2.Close()
                    If rate3 IsNot Nothing AndAlso rate3.State > 0 Then rate3.Close()
                End Try
                ' Moves to the next group only after all three channel attempts, whatever their
                ' outcome.
                auxrec.MoveNext()
            End While
            auxrec.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & alarma)
            If auxrec IsNot Nothing AndAlso auxrec.State > 0 Then auxrec.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a text command on the shared dbs connection with one positional input parameter per
    ''' value, bound to the ? markers in order. Callers either pass it to Recordset.Open or call
    ''' Execute on it.
    ''' </summary>
    Private Function comando_m7(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        comando.CommandText = sql
        For Each valor As Object In valores
            ' Every value is sent as a Unicode string. Nothing and DBNull become "" and anything
            ' else goes through CStr, so numbers and dates reach the database as strings, and
            ' callers must pre-format dates, as the inserts above do.
            Dim texto As String = ""
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then texto = CStr(valor)
            ' Size is the text length, but at least 1, so an empty value still gets a positive
            ' size. For example, cuenta 1234 is sent as "1234" with size 4, and "" is sent with
            ' size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando
    End Function
End Module
