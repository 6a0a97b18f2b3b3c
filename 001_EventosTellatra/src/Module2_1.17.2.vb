' Records the closing of a monitored account partition and fans it out to history, closing
' follow-up work and notifications. cierre_NT unpacks a 14-slot object array and looks up the
' users tied to the account and partition. It first tries to credit the closing to a matching
' user. Failing that, it falls back to crediting the partition itself. In both paths the same
' order applies: pasada_cierre picks the event text, hist_dat_id writes the entry, varios_cierre
' runs, then verifica_group_sms_mail_notify starts on a new thread with a 15-slot string array.
Partial Module Module2_1


    ''' <summary>
    ''' Expects at least 14 items in this order: account code, partition number, code, user, event,
    ''' group, partition label, description, module, verified flag, server address, server port,
    ''' bank code, partition id.
    ''' </summary>
    Private Sub cierre_NT(array_cierre_NT_m1 As Object())
        Dim codigo_SIA_CI_NT_m1 = array_cierre_NT_m1(0)
        Dim num_part = array_cierre_NT_m1(1)
        Dim codigo = array_cierre_NT_m1(2)
        Dim usr = array_cierre_NT_m1(3)
        Dim evento = array_cierre_NT_m1(4)
        Dim grupo = array_cierre_NT_m1(5)
        Dim particion = array_cierre_NT_m1(6)
        Dim descrip = array_cierre_NT_m1(7)
        Dim modulo = array_cierre_NT_m1(8)
        Dim verificado = array_cierre_NT_m1(9)
        Dim addr_srvr = array_cierre_NT_m1(10)
        Dim port_srvr = array_cierre_NT_m1(11)
        Dim cod_bco_ci_nt = array_cierre_NT_m1(12)
        Dim id_part = array_cierre_NT_m1(13)
        Dim rs_msj As New ADODB.Recordset
        ' The array has four slots (0 to 3), but only the first three are set to blank. They fill
        ' positions 11 to 13 of both notification arrays.
        Dim array_sm_sw(3) As String
        array_sm_sw(0) = ""
        array_sm_sw(1) = ""
        array_sm_sw(2) = ""

        Try

            ' When usr has no numeric value, the partition id stands in. For example, usr "0" with
            ' id_part 17 makes usr 17. Val also gives 0 for text that does not start with a
            ' number.
            If Val(usr) = 0 And id_part > 0 Then usr = id_part

            ' Single quotes are doubled so both values stay inside their SQL string literals. The
            ' cursor is read-only and is only walked forward with MoveNext.
            rs_msj.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(codigo_SIA_CI_NT_m1), "'", "''") & "' and num_part = '" & Replace(CStr(num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The user search runs only when the bank code is shorter than three characters
                ' and verifica_evento accepts the code and event pair. Any other case goes
                ' straight to the partition fallback below.
                If Len(cod_bco_ci_nt) < 3 Then
                    If verifica_evento(codigo, evento) = True Then
                        While rs_msj.EOF = False
                            ' The first row whose usr passes us_zn1_id wins. Later rows are never
                            ' checked because of the GoTo below.
                            If us_zn1_id(rs_msj("usr").Value.ToString, usr) Then
                                Try
                                    ' When pasada_cierre is true, the event name is replaced with
                                    ' a fixed late-closing text. The language is English only when
                                    ' idioma is exactly "English"; any other value gives Spanish.
                                    ' Now.ToUniversalTime.ToLocalTime ends up as local time,
                                    ' formatted as HH:mm:ss and day/month/year.
                                    If pasada_cierre(codigo_SIA_CI_NT_m1, num_part) = True Then
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, "CLOSING TIME PAST", grupo, rs_msj("nombre").Value.ToString & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", addr_srvr, port_srvr, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, "CIERRE PASADO DE HORARIO", grupo, rs_msj("nombre").Value.ToString & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", addr_srvr, port_srvr, Nothing)
                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, evento, grupo, rs_msj("nombre").Value.ToString & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", addr_srvr, port_srvr, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, evento, grupo, rs_msj("nombre").Value.ToString & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", addr_srvr, port_srvr, Nothing)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' The failure is logged, and varios_cierre and the
                                    ' notification still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Pasada Cierre  - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
                                End Try
                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m1, num_part, descrip, modulo)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Varios Cierre  - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
                                End Try

                                ' Fifteen slots in a fixed order. The user label is the user's
                                ' name followed by the usr value in parentheses. Slots 9 and 10
                                ' are blank, and the last slot is Nothing.
                                Dim array_mensajes() As String = {codigo_SIA_CI_NT_m1, descrip, modulo, evento, grupo, codigo, rs_msj("nombre").Value.ToString & " - (" & usr & ")", num_part, usr, "", "", array_sm_sw(0), array_sm_sw(1), array_sm_sw(2), Nothing}
                                ' The thread field is replaced on every call and never joined.
                                ' Notification runs alongside this sub, which returns without
                                ' waiting for it.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_mensajes)

                                ' Jumps past the partition fallback, so a matched user yields
                                ' exactly one history entry, one varios_cierre call and one
                                ' notification.
                                GoTo fin_cierre
                            End If
                            rs_msj.MoveNext()
                        End While
                    End If
                End If
            Catch ex As Exception
                ' After any exception raised in this search block is logged, execution continues
                ' into the fallback below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  CierreNT - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
            End Try
            Try
                ' Fallback path, reached when no user matched, the search was skipped, or the
                ' search failed. It mirrors the user path but labels the entry with the partition
                ' label instead of a user name.
                If pasada_cierre(codigo_SIA_CI_NT_m1, num_part) = True Then
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, "CLOSING TIME PAST", grupo, particion & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", addr_srvr, port_srvr, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, "CIERRE PASADO DE HORARIO", grupo, particion & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", addr_srvr, port_srvr, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, evento, grupo, particion & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", addr_srvr, port_srvr, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m1, num_part, codigo, evento, grupo, particion & " - (" & usr & ")", descrip, modulo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", addr_srvr, port_srvr, Nothing)
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
            End Try

            Try
                varios_cierre(codigo_SIA_CI_NT_m1, num_part, descrip, modulo)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Varios Cierre 2 - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
            End Try

            ' Same layout as the user notification array, with the partition label in slot 6.
            Dim array_mensajes2() As String = {codigo_SIA_CI_NT_m1, descrip, modulo, evento, grupo, codigo, particion & " - (" & usr & ")", num_part, usr, "", "", array_sm_sw(0), array_sm_sw(1), array_sm_sw(2), Nothing}
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_mensajes2)
fin_cierre:
            ' Both the matched and the fallback path end here, so the recordset is closed once on
            ' normal exit.
            rs_msj.Close()
        Catch ex As Exception
            Err.Clear()
            If rs_msj Is Nothing = False Then
                ' A State above zero means the recordset is still open. The filter is cleared
                ' before closing, and the reference is dropped afterwards.
                If rs_msj.State > 0 Then
                    rs_msj.Filter = ""
                    rs_msj.Close()
                End If
                rs_msj = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - codigo_SIA_CI_NT_m1 -  " & codigo_SIA_CI_NT_m1 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & modulo & " descrip: " & particion)
        End Try


    End Sub

End Module
