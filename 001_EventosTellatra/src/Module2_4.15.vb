Imports Eventos_Tellatra.Module1
Imports ADODB
Partial Module Module2_4
    ''' <summary>
    ''' Handles one closing (arming) event for an account and partition. It looks up the account's
    ''' users and, if the event passes verifica_evento and orga is shorter than three characters,
    ''' takes the first user that us_zn1_id accepts for the socket. For that user it writes a
    ''' history entry, runs varios_cierre and starts a notification thread, then jumps straight to
    ''' closing the recordset. If no user matches, or either check fails, the same three steps run
    ''' once with descrip in place of the user's name. Each step has its own Try, so one failure is
    ''' logged and the remaining steps still run.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m4 As Object())
        ' The caller passes at least fourteen positional values, indexes 0 to 13. These reads sit
        ' outside any Try, so a shorter array throws out of the method.
        Dim codigo_SIA_CI_NT_m4 = array_cierre_NT_m4(0)
        Dim num_part = array_cierre_NT_m4(1)
        Dim codigo = array_cierre_NT_m4(2)
        Dim socket = array_cierre_NT_m4(3)
        Dim verificacion = array_cierre_NT_m4(4)
        Dim tipo = array_cierre_NT_m4(5)
        Dim descrip = array_cierre_NT_m4(6)
        Dim grupo = array_cierre_NT_m4(7)
        Dim orla = array_cierre_NT_m4(8)
        Dim idtablasuper = array_cierre_NT_m4(9)
        Dim equipo = array_cierre_NT_m4(10)
        Dim usr_sia = array_cierre_NT_m4(11)
        Dim orga = array_cierre_NT_m4(12)
        Dim socket_preciso = array_cierre_NT_m4(13)
        Dim rs_usr As Recordset
        rs_usr = New Recordset()
        ' Declares four slots, but only indexes 0 to 2 are set and forwarded, to slots 11 to 13 of
        ' each notification array.
        Dim array_envio_sms_mail(3) As String
        array_envio_sms_mail(0) = ""
        array_envio_sms_mail(1) = ""
        array_envio_sms_mail(2) = ""
        Try
            ' Val gives 0 for an empty, non-numeric or "0" socket, so a positive socket_preciso
            ' replaces it; for example, socket "" with socket_preciso 5 becomes 5 in every text
            ' and array below.
            If Val(socket) = 0 And socket_preciso > 0 Then
                socket = socket_preciso
            End If

            ' Single quotes are doubled so each value stays inside its SQL literal; for example,
            ' O'Neil becomes O''Neil. The cursor is only read forward here.
            rs_usr.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(codigo_SIA_CI_NT_m4), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' Len of Nothing is 0, so a missing orga still allows the per-user search; three
                ' or more characters send the event straight to the general path.
                If Len(orga) < 3 Then
                    If verifica_evento(codigo, verificacion) Then
                        While Not rs_usr.EOF
                            ' CInt throws on a non-numeric usr value, which ends the loop through
                            ' the catch below and falls through to the general path.
                            If us_zn1_id(CInt(rs_usr.Fields("usr").Value.ToString()), socket) Then
                                Try
                                    ' A closing after the scheduled time stores the fixed
                                    ' past-schedule text as the event. Otherwise the verificacion
                                    ' value is stored, and the rest of the entry is the same.
                                    If pasada_cierre(codigo_SIA_CI_NT_m4, num_part) Then
                                        If idioma = "English" Then
                                            ' Converting to UTC and back to local yields the
                                            ' current local time; time and date are formatted into
                                            ' separate arguments.
                                            hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, "CLOSING TIME PAST", tipo, rs_usr.Fields("nombre").Value.ToString() & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", equipo, usr_sia, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, "CIERRE PASADO DE HORARIO", tipo, rs_usr.Fields("nombre").Value.ToString() & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", equipo, usr_sia, Nothing)

                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, verificacion, tipo, rs_usr.Fields("nombre").Value.ToString() & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", equipo, usr_sia, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, verificacion, tipo, rs_usr.Fields("nombre").Value.ToString() & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", equipo, usr_sia, Nothing)
                                        End If

                                    End If
                                Catch ex As Exception
                                    ' A failed history write is only logged, so varios_cierre and
                                    ' the notification still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Pasada Cierre  - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
                                End Try
                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m4, num_part, grupo, orla)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Varios Cierre  - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
                                End Try
                                ' Fifteen slots, 0 to 14. Slots 9 and 10 stay empty and slot 14
                                ' stays Nothing; the general path below fills the same layout.
                                Dim array_sms_mail_whats(14) As String
                                array_sms_mail_whats(0) = codigo_SIA_CI_NT_m4
                                array_sms_mail_whats(1) = grupo
                                array_sms_mail_whats(2) = orla
                                array_sms_mail_whats(3) = verificacion
                                array_sms_mail_whats(4) = tipo
                                array_sms_mail_whats(5) = codigo
                                array_sms_mail_whats(6) = rs_usr.Fields("nombre").Value.ToString() & " - (" & socket & ")"
                                array_sms_mail_whats(7) = num_part
                                array_sms_mail_whats(8) = socket
                                array_sms_mail_whats(9) = ""
                                array_sms_mail_whats(10) = ""
                                array_sms_mail_whats(11) = array_envio_sms_mail(0)
                                array_sms_mail_whats(12) = array_envio_sms_mail(1)
                                array_sms_mail_whats(13) = array_envio_sms_mail(2)
                                ' thread_sms_whats is a shared module field that each call
                                ' overwrites. The thread is never joined, so this method returns
                                ' without waiting for sending.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_sms_mail_whats)
                                ' Skipping the general path keeps a matched closing from being
                                ' recorded and notified a second time.
                                GoTo cierre_rs
                            End If
                            ' The cursor advances only for users that us_zn1_id rejects, because a
                            ' match leaves through the GoTo above.
                            rs_usr.MoveNext()
                        End While
                    End If
                End If
            Catch ex As Exception
                ' A failure in the check or the loop is logged, and control falls through to the
                ' general path, so the closing is still recorded without a user name.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  CierreNT - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
            End Try
            Try
                ' General path: it is reached when no user matched, and it repeats the per-user
                ' choice of event text.
                If pasada_cierre(codigo_SIA_CI_NT_m4, num_part) Then
                    If idioma = "English" Then
                        ' descrip replaces the user's name, followed by the socket in parentheses.
                        hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, "CLOSING TIME PAST", tipo, descrip & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", equipo, usr_sia, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, "CIERRE PASADO DE HORARIO", tipo, descrip & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", equipo, usr_sia, Nothing)
                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, verificacion, tipo, descrip & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", equipo, usr_sia, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m4, num_part, codigo, verificacion, tipo, descrip & " - (" & socket & ")", grupo, orla, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", equipo, usr_sia, Nothing)

                    End If

                End If
            Catch ex As Exception
                ' As in the per-user path, a failed write here is only logged before varios_cierre
                ' runs.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
            End Try
            Try
                varios_cierre(codigo_SIA_CI_NT_m4, num_part, grupo, orla)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Varios Cierre 2 - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
            End Try
            ' Same slot layout as the per-user array, with slot 6 built from descrip instead of
            ' the user's name.
            Dim array_sms_mail_whats_general(14) As String
            array_sms_mail_whats_general(0) = codigo_SIA_CI_NT_m4
            array_sms_mail_whats_general(1) = grupo
            array_sms_mail_whats_general(2) = orla
            array_sms_mail_whats_general(3) = verificacion
            array_sms_mail_whats_general(4) = tipo
            array_sms_mail_whats_general(5) = codigo
            array_sms_mail_whats_general(6) = descrip & " - (" & socket & ")"
            array_sms_mail_whats_general(7) = num_part
            array_sms_mail_whats_general(8) = socket
            array_sms_mail_whats_general(9) = ""
            array_sms_mail_whats_general(10) = ""
            array_sms_mail_whats_general(11) = array_envio_sms_mail(0)
            array_sms_mail_whats_general(12) = array_envio_sms_mail(1)
            array_sms_mail_whats_general(13) = array_envio_sms_mail(2)
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_sms_mail_whats_general)
' Both the matched path and the general path end here, so the recordset is closed once on success.
cierre_rs:
            rs_usr.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when the query itself or the general-path notification setup throws. A
            ' non-zero State means the recordset is still open, so its filter is cleared and it is
            ' closed before the reference is dropped.
            If Not rs_usr Is Nothing Then
                If rs_usr.State > 0 Then

                    rs_usr.Filter = ""
                    rs_usr.Close()
                End If
                rs_usr = Nothing
            End If
            ' The log carries account, group, partition, code and description, so each failure can
            ' be traced to its event.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - codigo_SIA_CI_NT_m4 -  " & codigo_SIA_CI_NT_m4 & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & orla & " descrip: " & descrip)
        End Try
    End Sub
End Module
