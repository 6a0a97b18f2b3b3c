' Records an opening event for an account and partition, then sends a notification about it in the
' background. apertura_NT first reads the account's users from the usuarios table. When the event
' passes its checks, the first user that matches the partition supplies the description; otherwise
' a fallback records the same event using the caller's tip text. In both paths the event text
' comes from fuera_apert, then pasada_apert, else the received don. Each path calls hist_dat_id,
' then varios_apertura, then starts verifica_group_sms_mail_notify on the shared thread_sms_whats
' field, with idioma choosing English or Spanish fixed texts.
Imports ADODB
Imports System.Threading
Partial Module Module2_2
    ''' <summary>
    ''' Reads positions 0 to 14 of the array by index, with no length check. Unpacking happens
    ''' before the outer Try, so a shorter array throws IndexOutOfRangeException straight to the
    ''' caller.
    ''' </summary>
    Private Sub apertura_NT(array_apertura_m2_nt_m2_m2 As Object())
        Dim usuario As Object = array_apertura_m2_nt_m2_m2(0)
        Dim num_part As Object = array_apertura_m2_nt_m2_m2(1)
        Dim codigo_SIA As Object = array_apertura_m2_nt_m2_m2(2)
        Dim part As Object = array_apertura_m2_nt_m2_m2(3)
        Dim don As Object = array_apertura_m2_nt_m2_m2(4)
        Dim evento_num As Object = array_apertura_m2_nt_m2_m2(5)
        Dim tip As Object = array_apertura_m2_nt_m2_m2(6)
        Dim dia_rep As Object = array_apertura_m2_nt_m2_m2(7)
        Dim hora_rep As Object = array_apertura_m2_nt_m2_m2(8)
        Dim part_rep As Object = array_apertura_m2_nt_m2_m2(9)
        Dim obser_disp As Object = array_apertura_m2_nt_m2_m2(10)
        Dim add As Object = array_apertura_m2_nt_m2_m2(11)
        ' [and] is bracketed because And is a VB keyword; add and [and] are passed through
        ' unchanged as the 12th and 13th history items.
        Dim [and] As Object = array_apertura_m2_nt_m2_m2(12)
        Dim bxc As Object = array_apertura_m2_nt_m2_m2(13)
        Dim bxd As Object = array_apertura_m2_nt_m2_m2(14)
        ' Opened by the query below and closed at cerrar_rs or in the outer Catch. It stays open
        ' while the branches run because they read the nombre field of the current row.
        Dim rs1 As New ADODB.Recordset
        ' Set once an event from a matched user has been recorded, so the Catch after the user
        ' loop can tell whether the fallback would record it a second time.
        Dim registrado_ap_nt_m2 As Boolean = False
        ' Declares four slots (indexes 0 to 3); only the first three get empty strings, and those
        ' three are passed as the 12th to 14th notification items.
        Dim extra_notif(3) As String
        extra_notif(0) = ""
        extra_notif(1) = ""
        extra_notif(2) = ""
        Try

            ' A partition whose Val is zero, such as "" or "0", is replaced by bxd when bxd is
            ' positive. For example, part "" with bxd 4 makes part 4, which is then used in the
            ' user match and appears in descriptions as " - (4)".
            If (Val(part) = 0 And bxd > 0) Then
                part = bxd
            End If
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            ' Parameterized query: usuario and num_part are sent as Unicode string parameters of
            ' up to 255 characters instead of being spliced into the SQL text.
            cmd.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(usuario)))
            cmd.Parameters.Append(cmd.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
            ' Dynamic, read-only cursor; the rows are only read and walked forward with MoveNext.
            rs1.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' A bxc shorter than three characters, such as "12", allows the per-user match,
                ' and Len of Nothing is 0, so a missing bxc also passes. A bxc such as "123" skips
                ' directly to the fallback that records under tip.
                If Len(bxc) < 3 Then
                    ' When verifica_evento returns False for this code and don, the user loop is
                    ' skipped and the fallback records the event.
                    If verifica_evento(codigo_SIA, don) Then
                        ' With no rows for the account, EOF is true at once and control falls
                        ' through to the fallback.
                        Do While Not rs1.EOF
                            ' The first row whose usr passes us_zn1_id for this partition is used.
                            ' Later rows are never examined because every branch ends with GoTo
                            ' cerrar_rs.
                            If us_zn1_id(rs1.Fields("usr").Value.ToString, part) Then
                                ' fuera_apert is checked before pasada_apert, so if both would
                                ' hold, the event is stored as the after-hours opening with the
                                ' fixed event number "2" instead of evento_num.
                                If fuera_apert(usuario, num_part) Then
                                    If idioma = "English" Then
                                        ' The 14-item history record ends in Nothing and keeps the
                                        ' reported dia_rep and hora_rep next to the current local
                                        ' time (24-hour HH:mm:ss) and date (dd/MM/yyyy) of
                                        ' processing. The description is the row's nombre plus the
                                        ' partition in parentheses, for example "nombre - (4)".
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "OPENING AFTER HOURS", "2", rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                                    Else
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "APERTURA FUERA DE HORARIO", "2", rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                                    End If
                                    ' Set before the follow-up calls, so if varios_apertura or the
                                    ' thread start throws, the Catch below jumps to cerrar_rs
                                    ' instead of recording the event again in the fallback.
                                    registrado_ap_nt_m2 = True
                                    ' Receives only the account, partition and reported day and
                                    ' hour, not the chosen event text.
                                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                                    If idioma = "English" Then
                                        ' The notification runs on a new thread, so this Sub does
                                        ' not wait for it. thread_sms_whats is overwritten on each
                                        ' call and refers only to the last started thread. The
                                        ' 15-item array carries the event text and number at
                                        ' positions 3 and 4 and ends in Nothing.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "OPENING AFTER HOURS", "2", codigo_SIA, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "APERTURA FUERA DE HORARIO", "2", codigo_SIA, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                                    End If
                                ElseIf pasada_apert(usuario, num_part) Then
                                    ' Same steps as the after-hours branch, except that this
                                    ' branch keeps the caller's evento_num as the event number.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "OPENING HOURS LAST", evento_num, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                                    Else
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "APERTURA PASADA DE HORARIO", evento_num, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                                    End If
                                    registrado_ap_nt_m2 = True
                                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                                    If idioma = "English" Then
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "OPENING HOURS LAST", evento_num, codigo_SIA, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "APERTURA PASADA DE HORARIO", evento_num, codigo_SIA, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                                    End If
                                Else
                                    ' Neither time check held, so the caller's don becomes the
                                    ' event text. Here only the history text depends on idioma;
                                    ' the notification below is the same in both languages.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, don, evento_num, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                                    Else
                                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, don, evento_num, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                                    End If
                                    registrado_ap_nt_m2 = True
                                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, don, evento_num, codigo_SIA, rs1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                                End If
                                ' Jumps past the fallback to close the recordset; without it the
                                ' event would be recorded a second time under tip.
                                GoTo cerrar_rs
                            End If
                            ' Reached only when us_zn1_id rejected the current row.
                            rs1.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An error while matching users is only logged. Unless the matched user's event was
                ' already recorded, execution then continues into the fallback, which records the
                ' event under tip.
                Err.Clear()
                ' The log context names this step codigo_SIA_ap_nt_m2, so it can be told apart
                ' from fallback and outer failures.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - codigo_SIA_ap_nt_m2 - " & usuario & " - " & dia_rep & " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & hora_rep & " descrip: " & tip)
                If registrado_ap_nt_m2 Then GoTo cerrar_rs
            End Try

            ' Reached when bxc is too long, verifica_evento is False, no user matched, or the
            ' match failed before anything was recorded. It repeats the same three-way choice but
            ' uses tip as the description, so tip "door" with part 4 becomes "door - (4)".
            Try
                ' fuera_apert and pasada_apert are called again here with the same arguments, even
                ' when the matched path had already evaluated them before failing.
                If fuera_apert(usuario, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "OPENING AFTER HOURS", "2", tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                    Else
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "APERTURA FUERA DE HORARIO", "2", tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                    End If
                    ' As in the matched path, varios_apertura runs after the history record and
                    ' before the notification thread starts.
                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "OPENING AFTER HOURS", "2", codigo_SIA, tip & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "APERTURA FUERA DE HORARIO", "2", codigo_SIA, tip & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                    End If
                ElseIf pasada_apert(usuario, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "OPENING HOURS LAST", evento_num, tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                    Else
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, "APERTURA PASADA DE HORARIO", evento_num, tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                    End If
                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "OPENING HOURS LAST", evento_num, codigo_SIA, tip & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, "APERTURA PASADA DE HORARIO", evento_num, codigo_SIA, tip & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, don, evento_num, tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, [and], Nothing})
                    Else
                        hist_dat_id(New String() {usuario, num_part, codigo_SIA, don, evento_num, tip & " - (" & part & ")", dia_rep, hora_rep, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, [and], Nothing})
                    End If
                    varios_apertura(usuario, num_part, dia_rep, hora_rep)
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String() {usuario, dia_rep, hora_rep, don, evento_num, codigo_SIA, tip & " - (" & part & ")", num_part, part, "", "", extra_notif(0), extra_notif(1), extra_notif(2), Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                ' Failures here are only logged, and the Catch falls through to cerrar_rs, so the
                ' recordset is still closed.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - Fuera Apert " & usuario & " - " & dia_rep & " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & hora_rep & " descrip: " & tip)
            End Try
' Common exit for the matched path, the fallback and the logged failures of both; when the query
' succeeded, the recordset is still open here.
cerrar_rs:
            rs1.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when the query, the partition substitution or the Close above fails. The
            ' State check avoids closing a recordset that never opened, and the Filter is cleared
            ' before Close.
            If rs1 IsNot Nothing Then
                If rs1.State > ObjectStateEnum.adStateClosed Then
                    rs1.Filter = ""
                    rs1.Close()
                End If
                ' Drops the recordset reference; after this only the error is logged and no
                ' further event is recorded.
                rs1 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - " & usuario & " - " & dia_rep & " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & hora_rep & " descrip: " & tip)
        End Try

    End Sub
End Module
