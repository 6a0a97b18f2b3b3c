' Handles a closing event for one account and partition. It looks up the users of that account and
' picks the first one that passes a zone check against the centre value. For that user it records
' a history entry, runs the closing extras and starts a notification thread. When no user is
' picked, or the scan is skipped or fails, the same three steps run once, with the zone value in
' place of the user's name. The history label depends on a past-schedule check and on the idioma
' setting, and the recordset is closed on both paths.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Reflection
Imports ADODB
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Partial Module Module2_6

    ''' <summary>
    ''' The array must hold at least 14 entries, which are read by position into the locals below.
    ''' This indexing happens before the Try, so a shorter array raises to the caller without being
    ''' logged.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m6 As Object())
        Dim codigo_SIA_CI_NT_m6 = array_cierre_NT_m6(0)
        Dim num_part = array_cierre_NT_m6(1)
        Dim codigo_SIA_id = array_cierre_NT_m6(2)
        Dim nombre_centro_CI = array_cierre_NT_m6(3)
        Dim evento_id = array_cierre_NT_m6(4)
        Dim part_id = array_cierre_NT_m6(5)
        Dim zona_id = array_cierre_NT_m6(6)
        Dim descripcion = array_cierre_NT_m6(7)
        Dim usuario_id = array_cierre_NT_m6(8)
        Dim usuario_name = array_cierre_NT_m6(9)
        Dim address = array_cierre_NT_m6(10)
        Dim html = array_cierre_NT_m6(11)
        Dim time_one = array_cierre_NT_m6(12)
        Dim time_two = array_cierre_NT_m6(13)
        Dim usuario_rs As New ADODB.Recordset
        ' Four slots are allocated, but only slots 0 to 2 are set. These are forwarded as entries
        ' 11 to 13 of each notification array, and they are always empty strings here.
        Dim sub_array_group(3) As String
        sub_array_group(0) = ""
        sub_array_group(1) = ""
        sub_array_group(2) = ""
        Try
            ' Val reads the leading number of the value, so an empty or non-numeric centre value
            ' gives 0. In that case a positive time_two takes its place: "" with time_two 5
            ' becomes 5. That value then feeds the zone check and every label below.
            If (Val(nombre_centro_CI) = 0 And time_two > 0) Then
                nombre_centro_CI = time_two
            End If
            Dim usuario_cmd As New ADODB.Command
            usuario_cmd.ActiveConnection = dbs
            ' Both filters are bound as parameters rather than concatenated into the SQL, and both
            ' are sent as wide-character text.
            usuario_cmd.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Prefixing "" makes a Nothing or DBNull value become an empty string before
            ' conversion.
            Dim cuenta_mst_valor As String = CStr("" & codigo_SIA_CI_NT_m6)
            Dim num_part_valor As String = CStr("" & num_part)
            ' A variable-length text parameter needs a positive size, so an empty value is still
            ' declared with size 1.
            usuario_cmd.Parameters.Append(usuario_cmd.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_mst_valor)), cuenta_mst_valor))
            usuario_cmd.Parameters.Append(usuario_cmd.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_valor)), num_part_valor))
            ' The recordset is read-only and is scanned forward with MoveNext.
            usuario_rs.Open(usuario_cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' The per-user scan runs only when time_one is at most two characters long and
                ' verifica_evento approves. AndAlso keeps verifica_evento from being called when
                ' time_one is longer. When the scan does not run, control drops to the fallback
                ' after this Try.
                If Len(time_one) < 3 AndAlso verifica_evento(codigo_SIA_id, evento_id) Then
                    While Not usuario_rs.EOF
                        ' The first user whose usr value passes us_zn1_id for the centre value is
                        ' chosen. Later rows are not examined, because of the GoTo at the end of
                        ' this block.
                        If us_zn1_id(usuario_rs.Fields("usr").Value.ToString(), nombre_centro_CI) Then
                            Try
                                ' When pasada_cierre is true, the fixed late-closing text is
                                ' stored instead of evento_id. Any idioma other than exactly
                                ' "English" uses the Spanish texts. The user column shows the
                                ' user's name followed by the centre value in parentheses.
                                If pasada_cierre(codigo_SIA_CI_NT_m6, num_part) Then
                                    If idioma = "English" Then
                                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, "CLOSING TIME PAST", part_id, usuario_rs.Fields("nombre").Value.ToString() & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address, html, Nothing)
                                    Else
                                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, "CIERRE PASADO DE HORARIO", part_id, usuario_rs.Fields("nombre").Value.ToString() & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address, html, Nothing)
                                    End If
                                Else
                                    If idioma = "English" Then
                                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, evento_id, part_id, usuario_rs.Fields("nombre").Value.ToString() & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address, html, Nothing)
                                    Else
                                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, evento_id, part_id, usuario_rs.Fields("nombre").Value.ToString() & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address, html, Nothing)
                                    End If
                                End If
                            Catch ex As Exception
                                ' A failure in the history step is only logged, so the closing
                                ' extras and the notification below still run.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Pasada Cierre  - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
                            End Try
                            Try
                                varios_cierre(codigo_SIA_CI_NT_m6, num_part, descripcion, usuario_id)
                            Catch ex As Exception
                                ' A failure in varios_cierre is also just logged and does not
                                ' prevent the notification.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Varios Cierre  - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
                            End Try
                            ' The array has 15 slots: index 14 stays Nothing, and indexes 9 and 10
                            ' are empty. verifica_group_sms_mail_notify receives the array as one
                            ' object, so the slot order must stay as built here.
                            Dim parametros_envio_sms_whats(14) As String
                            parametros_envio_sms_whats(0) = codigo_SIA_CI_NT_m6
                            parametros_envio_sms_whats(1) = descripcion
                            parametros_envio_sms_whats(2) = usuario_id
                            parametros_envio_sms_whats(3) = evento_id
                            parametros_envio_sms_whats(4) = part_id
                            parametros_envio_sms_whats(5) = codigo_SIA_id
                            parametros_envio_sms_whats(6) = usuario_rs.Fields("nombre").Value.ToString() & " - (" & nombre_centro_CI & ")"
                            parametros_envio_sms_whats(7) = num_part
                            parametros_envio_sms_whats(8) = nombre_centro_CI
                            parametros_envio_sms_whats(9) = ""
                            parametros_envio_sms_whats(10) = ""
                            parametros_envio_sms_whats(11) = sub_array_group(0)
                            parametros_envio_sms_whats(12) = sub_array_group(1)
                            parametros_envio_sms_whats(13) = sub_array_group(2)
                            ' The notification runs on its own thread, and this method does not
                            ' wait for it. The shared thread_sms_whats variable holds only the
                            ' most recently started thread.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(parametros_envio_sms_whats)
                            ' Jumping to cerrar_rs skips the fallback block below, so the fallback
                            ' steps are not run again after a user was matched.
                            GoTo cerrar_rs
                        End If
                        usuario_rs.MoveNext()
                    End While
                End If
            Catch ex As Exception
                ' An error anywhere in the scan is logged, and control then continues into the
                ' fallback steps.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  CierreNT - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
            End Try
            Try
                ' This fallback path is reached when no user matched, the scan was skipped, or the
                ' scan failed. It uses the same late-closing and language choice as above, but the
                ' user column shows zona_id with the centre value.
                If pasada_cierre(codigo_SIA_CI_NT_m6, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, "CLOSING TIME PAST", part_id, zona_id & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address, html, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, "CIERRE PASADO DE HORARIO", part_id, zona_id & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address, html, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, evento_id, part_id, zona_id & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address, html, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo_SIA_id, evento_id, part_id, zona_id & " - (" & nombre_centro_CI & ")", descripcion, usuario_id, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address, html, Nothing)
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
            End Try
            Try
                ' This is the same closing call as in the per-user branch, again isolated so that
                ' its failure does not block the notification.
                varios_cierre(codigo_SIA_CI_NT_m6, num_part, descripcion, usuario_id)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Varios Cierre 2 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
            End Try
            ' The layout is the same as the per-user notification array, except that slot 6
            ' carries zona_id instead of the user's name.
            Dim parametros_envio_sms_whats_(14) As String
            parametros_envio_sms_whats_(0) = codigo_SIA_CI_NT_m6
            parametros_envio_sms_whats_(1) = descripcion
            parametros_envio_sms_whats_(2) = usuario_id
            parametros_envio_sms_whats_(3) = evento_id
            parametros_envio_sms_whats_(4) = part_id
            parametros_envio_sms_whats_(5) = codigo_SIA_id
            parametros_envio_sms_whats_(6) = zona_id & " - (" & nombre_centro_CI & ")"
            parametros_envio_sms_whats_(7) = num_part
            parametros_envio_sms_whats_(8) = nombre_centro_CI
            parametros_envio_sms_whats_(9) = ""
            parametros_envio_sms_whats_(10) = ""
            parametros_envio_sms_whats_(11) = sub_array_group(0)
            parametros_envio_sms_whats_(12) = sub_array_group(1)
            parametros_envio_sms_whats_(13) = sub_array_group(2)
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(parametros_envio_sms_whats_)
' Both paths reach this label, and the recordset is closed here in the normal case.
cerrar_rs:
            usuario_rs.Close()
        Catch ex As Exception
            Err.Clear()
            ' After an unexpected error, the recordset may never have opened. A State above 0
            ' means it is open, and only then is the filter cleared and the recordset closed
            ' before the reference is dropped.
            If Not usuario_rs Is Nothing Then
                If usuario_rs.State > 0 Then
                    usuario_rs.Filter = ""
                    usuario_rs.Close()
                End If
                usuario_rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo_SIA_id & " particion:" & usuario_id & " descrip: " & zona_id)
        End Try
    End Sub

End Module
