' Turns one monitored event into outgoing notices. It first builds a map link for the account and,
' when a camera URL is present, starts a background snapshot download; every later email insert,
' SMS call and WhatsApp/Telegram insert reuses that link and the snapshot file name. Each channel
' reads a *_conf table of recipients and keeps only those with a matching row in the paired *_tipo
' table for the event's tipo. The same three channels run first for the account and then, with the
' *_group_* tables, for each group joined through grupos1 where the account is cuenta_mst. All SQL
' goes through the shared connection dbs, with text values passed through sql_txt, and each
' channel logs its own failures through errors_log.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.ServiceProcess
Partial Module Module2_9

    ''' <summary>
    ''' Prepares a value for placement between single quotes in the SQL text built below. Nothing or
    ''' DBNull become an empty string, and each apostrophe is doubled, so it's becomes it''s.
    ''' </summary>
    Private Function sql_txt(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return Replace(CStr(valor), "'", "''")
    End Function

    ''' <summary>
    ''' Expects at least 14 items in fixed positions: cuenta, nom_cuenta, particion, tipo,
    ''' prioridad, codigo, descrip, num_part, url, direccion, delegacion, zona, then sub1 and sub2
    ''' for the snapshot thread. These reads happen before the Try, so a shorter array throws to the
    ''' caller instead of being logged.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        Dim _Consult As String
        Dim _Comando2 As ADODB.Recordset
        Dim _Comando As ADODB.Recordset
        Dim _Comando4 As ADODB.Recordset
        Dim _Comando5 As ADODB.Recordset
        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descrip As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim url As Object = array_sms_msj_whats_mail(8)
        Dim direccion As Object = array_sms_msj_whats_mail(9)
        Dim delegacion As Object = array_sms_msj_whats_mail(10)
        Dim zona As Object = array_sms_msj_whats_mail(11)
        Dim sub1 As Object = array_sms_msj_whats_mail(12)
        Dim sub2 As Object = array_sms_msj_whats_mail(13)
        ' url_cam takes the element at index 11, the same one stored in zona. A non-empty value is
        ' what triggers the snapshot download below.
        Dim url_cam As Object = zona
        Dim nom_file_cam As String


        Try


            Dim Rs As String = ""
            Dim maps_google_web As String = ""
            Dim hora_mon_aj2 As String
            Dim fecha_mon_aj2 As String

            Dim Rsfs As New ADODB.Recordset
            ' Only maps_google is used from this row. A missing client or a null or empty value
            ' leaves maps_google_web empty, and every insert and sms_msj call then carries an
            ' empty url.
            Rsfs.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not Rsfs.EOF Then
                If Not IsDBNull(Rsfs.Fields("maps_google").Value) Then
                    If Not Rsfs.Fields("maps_google").Value.ToString = "" Then
                        Rs = borra_space(Rsfs.Fields("maps_google").Value.ToString)
                        maps_google_web = "https://www.google.com/maps?q=" & Uri.EscapeDataString(Rs).ToString
                    End If
                End If
            End If
            Rsfs.Close()
            Rsfs = Nothing

            ' When both direccion and delegacion are non-empty, they replace any link built from
            ' maps_google. For example, "Calle 5" and "Centro" give a query made from whatever
            ' borra_space returns for "Calle 5,Centro", then percent-escaped.
            If direccion <> "" And delegacion <> "" Then
                Rs = borra_space(direccion & "," & delegacion)
                maps_google_web = "https://www.google.com/maps?q=" & Uri.EscapeDataString(Rs).ToString
            End If

            ' nom_file stays empty when there is no camera URL, so every url_cam column written
            ' below then holds just "/images/".
            Dim nom_file As String = ""
            If url_cam <> "" Then

                ' fecha_mon and hora_mon are not local to this method, and they are also written
                ' unescaped into every insert. DateTime.Parse throws on an unparsable value, which
                ' jumps to the outer Catch and skips all notices for this event.
                fecha_mon_aj2 = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                hora_mon_aj2 = Format(DateTime.Parse(hora_mon), "HH-mm-ss")

                ' The name is cuenta, a hyphen, then the date and time with no separator. For
                ' example, cuenta 1234 gives 1234-yyyy-MM-ddHH-mm-ss.jpg with the fields filled
                ' in.
                nom_file = cuenta & "-" & fecha_mon_aj2 & hora_mon_aj2 & ".jpg"

                ' The file is written under the system drive's sitios/tellatra/images folder. The
                ' inserts store only the relative /images/ path to it.
                nom_file_cam = (Environ("systemdrive") & "/sitios/tellatra/images/") & nom_file

                ' New String(4) allocates five slots, 0 to 4. Only slots 0 to 3 are filled, so
                ' slot 4 stays Nothing.
                Dim array_url_cam As String() = New String(4) {}
                array_url_cam(0) = nom_file_cam
                array_url_cam(1) = url_cam
                array_url_cam(2) = sub1
                array_url_cam(3) = sub2
                ' thread_url_cam_m9 is shared and is replaced on each call without waiting for a
                ' previous download. IsBackground lets the process exit without waiting, and the
                ' rows below are written while the file may not exist yet.
                thread_url_cam_m9 = New Thread(AddressOf Module1.grabar_file_url)
                thread_url_cam_m9.IsBackground = True
                thread_url_cam_m9.Start(array_url_cam)

            End If

            Try
                _Comando = New ADODB.Recordset
                _Consult = "select * from correos_conf where cuenta = '" & sql_txt(cuenta) & "'"
                _Comando.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' For each correos_conf row of the account, a correos_tipo row with the same
                ' id_mail and this tipo decides whether that address gets a correos row. The conf
                ' row's mail column supplies the address.
                Do While Not _Comando.EOF
                    _Comando2 = New ADODB.Recordset
                    _Consult = "select * from correos_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_mail = '" & sql_txt(_Comando.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                    _Comando2.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not _Comando2.EOF Then
                        ' An insert failure here escapes to the Catch below, which ends the email
                        ' loop for the remaining recipients. This differs from the WhatsApp path,
                        ' whose inserts have their own Try.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(maps_google_web) & "','" & sql_txt(_Comando.Fields("mail").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "','" & "/images/" & sql_txt(nom_file) & "')", ADODB.RecordTypeEnum.adSimpleRecord, 1)
                    End If
                    _Comando2.Close()
                    _Comando.MoveNext()
                Loop
                _Comando.Close()
                _Comando = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Closes only the recordsets still open (State > 0). _Comando2 may still hold one
                ' already closed on an earlier row, and the State test skips it.
                If _Comando2 IsNot Nothing AndAlso _Comando2.State > 0 Then _Comando2.Close()
                If _Comando IsNot Nothing AndAlso _Comando.State > 0 Then _Comando.Close()
            End Try

            ' This SMS block has its own Try. An exception here is logged, and WhatsApp/Telegram
            ' and all group notices still run.
            Try
            _Comando4 = New ADODB.Recordset
            _Consult = "select * from sms_msj_conf where cuenta = '" & sql_txt(cuenta) & "'"
            _Comando4.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not _Comando4.EOF
                _Comando5 = New ADODB.Recordset
                _Consult = "select * from sms_msj_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_sms = '" & sql_txt(_Comando4.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                _Comando5.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not _Comando5.EOF Then
                    ' SMS is not queued as a row. sms_msj is called directly with this recipient's
                    ' num_sms and puerto, once for each matching conf row.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, _Comando4.Fields("num_sms").Value.ToString, _Comando4.Fields("puerto").Value.ToString, maps_google_web)
                End If
                _Comando5.Close()
                _Comando4.MoveNext()
            Loop
            _Comando4.Close()
            _Comando4 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If _Comando5 IsNot Nothing AndAlso _Comando5.State > 0 Then _Comando5.Close()
                If _Comando4 IsNot Nothing AndAlso _Comando4.State > 0 Then _Comando4.Close()
            End Try

            Try
                Dim _ComandoWhats As New ADODB.Recordset
                _Consult = "select * from whats_msj_conf where cuenta = '" & sql_txt(cuenta) & "'"
                _ComandoWhats.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While Not _ComandoWhats.EOF
                    ' send_telegram "True" sets Telegram, and send_whatsapp "True" then overwrites
                    ' it. So both flags true gives Whatsapp, and neither gives an empty service in
                    ' the inserted row.
                    Dim whats_service As String = ""
                    If Not IsDBNull(_ComandoWhats.Fields("send_telegram").Value) Then
                        If Not _ComandoWhats.Fields("send_telegram").Value.ToString = "" Then
                            If _ComandoWhats.Fields("send_telegram").Value.ToString = "True" Then
                                whats_service = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(_ComandoWhats.Fields("send_whatsapp").Value) Then
                        If Not _ComandoWhats.Fields("send_whatsapp").Value.ToString = "" Then
                            If _ComandoWhats.Fields("send_whatsapp").Value.ToString = "True" Then
                                whats_service = "Whatsapp"
                            End If
                        End If
                    End If
                    ' This per-recipient Try means a failed whats_msj_tipo query skips only that
                    ' recipient; MoveNext still runs for the next conf row.
                    Try
                        Dim _Comandowhats2 As New ADODB.Recordset
                        _Consult = "select * from whats_msj_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_sms = '" & sql_txt(_ComandoWhats.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                        _Comandowhats2.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not _Comandowhats2.EOF Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(maps_google_web) & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(_ComandoWhats.Fields("num_sms").Value.ToString) & "','" & whats_service & "','" & "/images/" & sql_txt(nom_file) & "')", ADODB.RecordTypeEnum.adSimpleRecord, 1)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' Runs for each matching recipient even when its insert failed. Three
                            ' matching conf rows therefore produce three calls with the same event
                            ' data.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        _Comandowhats2.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try
                    _ComandoWhats.MoveNext()
                Loop
                _ComandoWhats.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Within this method, only this handler also writes to eventlog_control in
                ' addition to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try



            Dim _ComandoGruposMst As New ADODB.Recordset
            ' Groups are found through grupos1 rows whose cuenta_mst is this account, joined to
            ' grupos by id. Each group's nombre keys the *_group_* lookups below. A failure in
            ' this query or in the loop's MoveNext reaches the outer Catch and stops the remaining
            ' groups.
            _Consult = "select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt(cuenta) & "' and grupos1.id_grupo =  grupos.id"
            _ComandoGruposMst.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Do While Not _ComandoGruposMst.EOF

                Try
                    _Comando = New ADODB.Recordset
                    ' Same filter as the account email path, keyed by group name instead of
                    ' cuenta, with the tipo match in correos_group_tipo.
                    _Consult = "select * from correos_group_conf where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "'"
                    _Comando.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not _Comando.EOF
                        _Comando2 = New ADODB.Recordset
                        _Consult = "select * from correos_group_tipo where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_txt(_Comando.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                        _Comando2.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not _Comando2.EOF Then
                            ' Group recipients receive rows carrying the account's own event data
                            ' and map link. Nothing about the group goes into the row except the
                            ' recipient address.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(maps_google_web) & "','" & sql_txt(_Comando.Fields("mail").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "','" & "/images/" & sql_txt(nom_file) & "')", ADODB.RecordTypeEnum.adSimpleRecord, 1)
                        End If
                        _Comando2.Close()
                        _Comando.MoveNext()
                    Loop
                    _Comando.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If _Comando2 IsNot Nothing AndAlso _Comando2.State > 0 Then _Comando2.Close()
                    If _Comando IsNot Nothing AndAlso _Comando.State > 0 Then _Comando.Close()
                End Try
                Try
                    _Comando4 = New ADODB.Recordset
                    ' Mirrors the account SMS path: a matching sms_msj_group_tipo row calls
                    ' sms_msj directly with that row's num_sms and puerto.
                    _Consult = "select * from sms_msj_group_conf where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "'"
                    _Comando4.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not _Comando4.EOF
                        _Comando5 = New ADODB.Recordset
                        _Consult = "select * from sms_msj_group_tipo where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(_Comando4.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                        _Comando5.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not _Comando5.EOF Then
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, _Comando4.Fields("num_sms").Value.ToString, _Comando4.Fields("puerto").Value.ToString, maps_google_web)
                        End If
                        _Comando5.Close()
                        _Comando4.MoveNext()
                    Loop
                    _Comando4.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If _Comando5 IsNot Nothing AndAlso _Comando5.State > 0 Then _Comando5.Close()
                    If _Comando4 IsNot Nothing AndAlso _Comando4.State > 0 Then _Comando4.Close()
                End Try

                ' Declared inside the group loop, so each group gets a fresh recordset.
                ' _Comandowhats2 starts as Nothing so the Catch can test it before closing.
                Dim _ComandoWhats As New ADODB.Recordset
                Dim _Comandowhats2 As ADODB.Recordset = Nothing
                Try
                    _Consult = "select * from whats_msj_group_conf where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "'"
                    _ComandoWhats.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not _ComandoWhats.EOF
                        Dim whats_service As String = ""
                        ' Same precedence as the account path: Whatsapp wins when both flags are
                        ' "True".
                        If Not IsDBNull(_ComandoWhats.Fields("send_telegram").Value) Then
                            If Not _ComandoWhats.Fields("send_telegram").Value.ToString = "" Then
                                If _ComandoWhats.Fields("send_telegram").Value.ToString = "True" Then
                                    whats_service = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(_ComandoWhats.Fields("send_whatsapp").Value) Then
                            If Not _ComandoWhats.Fields("send_whatsapp").Value.ToString = "" Then
                                If _ComandoWhats.Fields("send_whatsapp").Value.ToString = "True" Then
                                    whats_service = "Whatsapp"
                                End If
                            End If
                        End If

                        ' Unlike the account path, a failed whats_msj_group_tipo query is not
                        ' caught per recipient. It ends this group's WhatsApp loop, and the Catch
                        ' below logs it.
                        _Comandowhats2 = New ADODB.Recordset
                        _Consult = "select * from whats_msj_group_tipo where grupo = '" & sql_txt(_ComandoGruposMst.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(_ComandoWhats.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'"
                        _Comandowhats2.Open(_Consult, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not _Comandowhats2.EOF Then
                            ' As in the account-level path, an insert failure here is logged by its
                            ' own Try; the WhatsApp loop for this group goes on and carga_db_app is
                            ' still called for that recipient.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(maps_google_web) & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(_ComandoWhats.Fields("num_sms").Value.ToString) & "','" & whats_service & "','" & "/images/" & sql_txt(nom_file) & "')", ADODB.RecordTypeEnum.adSimpleRecord, 1)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' As in the account path, runs once for each matching group recipient,
                            ' so a group with two matching rows adds two calls.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        _Comandowhats2.Close()
                        _ComandoWhats.MoveNext()
                    Loop
                    _ComandoWhats.Close()
                    ' Closes and clears this group's recordset before the next group creates its
                    ' own. The Catch below tests for Nothing and State, so it only closes a
                    ' recordset still open.
                    _ComandoWhats = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If _Comandowhats2 IsNot Nothing AndAlso _Comandowhats2.State > 0 Then _Comandowhats2.Close()
                    If _ComandoWhats IsNot Nothing AndAlso _ComandoWhats.State > 0 Then _ComandoWhats.Close()
                End Try


                ' Each group runs email, SMS and WhatsApp in separate Try blocks, so a failure in
                ' one channel does not skip the others for that group.
                _ComandoGruposMst.MoveNext()
            Loop
            _ComandoGruposMst.Close()
            ' Released only on the normal path. If the group loop throws, the outer Catch does not
            ' close this recordset.
            _ComandoGruposMst = Nothing


        Catch ex As Exception
            ' This is reached for failures outside the inner Try blocks, such as the client
            ' lookup, the snapshot setup or the group query. Everything
            ' after the failing step is skipped.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Sub

End Module
