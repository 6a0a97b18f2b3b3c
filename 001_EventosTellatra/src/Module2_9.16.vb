Imports System.Threading
Imports ADODB

Partial Module Module2_9
    ''' <summary>
    ''' Handles one closing event whose fields arrive packed in a 14-slot object array. It looks for
    ''' the first user of the account and partition whose zone matches the event code. On a match,
    ''' it writes a history row naming that user, runs varios_cierre and starts a notification
    ''' thread. Otherwise, it does the same three steps labelled with the event description.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m9 As Object())
        ' These reads sit outside the Try, so an array shorter than 14 elements throws to the
        ' caller instead of being logged here.
        Dim Cod_Cuenta_mst = array_cierre_NT_m9(0)
        Dim num_part = array_cierre_NT_m9(1)
        Dim Nevent = array_cierre_NT_m9(2)
        Dim Codevent = array_cierre_NT_m9(3)
        Dim listParti = array_cierre_NT_m9(4)
        Dim fechahora = array_cierre_NT_m9(5)
        Dim Descripevent = array_cierre_NT_m9(6)
        Dim userI = array_cierre_NT_m9(7)
        Dim particionI = array_cierre_NT_m9(8)
        Dim zonaI = array_cierre_NT_m9(9)
        Dim n0 = array_cierre_NT_m9(10)
        Dim n1 = array_cierre_NT_m9(11)
        Dim especialty = array_cierre_NT_m9(12)
        Dim def_zona = array_cierre_NT_m9(13)

        Dim rs_usuarios As Recordset = New Recordset
        ' Bounds of (3) give four slots. Slots 0 to 2 are set to empty strings and travel as
        ' positions 11 to 13 of the notification payload.
        Dim notify_user_ubic_prime_coac_super(3) As String
        notify_user_ubic_prime_coac_super(0) = ""
        notify_user_ubic_prime_coac_super(1) = ""
        notify_user_ubic_prime_coac_super(2) = ""
        Try
            ' Val returns 0 for an empty or non-numeric code, so the zone default takes over. For
            ' example, Codevent "" with def_zona 5 becomes 5. The non-short-circuit And evaluates
            ' both sides every time.
            If Val(Codevent) = 0 And def_zona > 0 Then
                Codevent = def_zona
            End If
            ' Cod_Cuenta_mst & "" turns Nothing into an empty string, and Replace doubles single
            ' quotes before they are spliced into the SQL text.
            rs_usuarios.Open("select * from usuarios where cuenta_mst = '" & Replace(Cod_Cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' User matching runs only for a specialty shorter than three characters that
                ' verifica_evento accepts. Any other event skips straight to the description-based
                ' path below.
                If Len(especialty) < 3 AndAlso verifica_evento(Nevent, listParti) = True Then
                    ' The loop stops at the first user that us_zn1_id accepts. Later rows are
                    ' never examined.
                    Do Until rs_usuarios.EOF
                        If us_zn1_id(rs_usuarios.Fields("usr").Value.ToString, Codevent) = True Then
                            Try
                                ' pasada_cierre decides what goes in the fourth history field.
                                ' True puts the fixed late-closing text there, and false puts
                                ' listParti there.
                                If pasada_cierre(Cod_Cuenta_mst, num_part) = True Then
                                    If idioma = "English" Then
                                        ' The history row has 14 slots: account, partition, event
                                        ' number, status text, event time, label, user, partition,
                                        ' local time and date of recording, dispatch note, n0, n1
                                        ' and a trailing Nothing. Converting Now to UTC and back
                                        ' yields local time again.
                                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, "CLOSING TIME PAST", fechahora, rs_usuarios.Fields("nombre").Value.ToString + " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", n0, n1, Nothing}
                                        hist_dat_id(newParam)
                                    Else
                                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, "CIERRE PASADO DE HORARIO", fechahora, rs_usuarios.Fields("nombre").Value.ToString + " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", n0, n1, Nothing}
                                        hist_dat_id(newParam)
                                    End If
                                Else
                                    If idioma = "English" Then
                                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, listParti, fechahora, rs_usuarios.Fields("nombre").Value.ToString + " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", n0, n1, Nothing}
                                        hist_dat_id(newParam)
                                    Else
                                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, listParti, fechahora, rs_usuarios.Fields("nombre").Value.ToString + " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", n0, n1, Nothing}
                                        hist_dat_id(newParam)
                                    End If
                                End If
                            Catch ex As Exception
                                ' Each step has its own Try, so a failed history write still lets
                                ' varios_cierre and the notification run.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Pasada Cierre  - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
                            End Try
                            Try
                                varios_cierre(Cod_Cuenta_mst, num_part, userI, particionI)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Varios Cierre  - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
                            End Try
                            ' The payload has 15 slots. Slots 9 and 10 are empty, and the label is
                            ' the user name with the event code, as in the history row.
                            Dim group_sms_whats As String() = {Cod_Cuenta_mst, userI, particionI, listParti, fechahora, Nevent, rs_usuarios.Fields("nombre").Value.ToString + " - (" & Codevent & ")", num_part, Codevent, "", "", notify_user_ubic_prime_coac_super(0), notify_user_ubic_prime_coac_super(1), notify_user_ubic_prime_coac_super(2), Nothing}
                            ' thread_sms_whats is a shared field that each call overwrites. The
                            ' thread is not joined, so this method returns without waiting for
                            ' notifications.
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(group_sms_whats)
                            ' Jumping past the fallback block means a matched user yields exactly
                            ' one history row, one varios_cierre call and one notification.
                            GoTo fin_cierre
                        End If
                        ' The cursor advances only after a non-matching row, because the matching
                        ' branch leaves through the GoTo.
                        rs_usuarios.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                ' An exception inside the loop is logged and then falls through to the fallback.
                ' The event is therefore still recorded, labelled by its description.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  CierreNT - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
            End Try
            ' The fallback runs when no user matched, when the specialty or verifica_evento gate
            ' failed, or when the matching block threw. It follows the same branching as above but
            ' uses Descripevent in place of the user name.
            Try
                If pasada_cierre(Cod_Cuenta_mst, num_part) = True Then
                    If idioma = "English" Then
                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, "CLOSING TIME PAST", fechahora, Descripevent & " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", n0, n1, Nothing}
                        hist_dat_id(newParam)
                    Else
                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, "CIERRE PASADO DE HORARIO", fechahora, Descripevent & " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", n0, n1, Nothing}
                        hist_dat_id(newParam)
                    End If
                Else
                    If idioma = "English" Then
                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, listParti, fechahora, Descripevent & " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", n0, n1, Nothing}
                        hist_dat_id(newParam)
                    Else
                        Dim newParam As String() = {Cod_Cuenta_mst, num_part, Nevent, listParti, fechahora, Descripevent & " - (" & Codevent & ")", userI, particionI, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", n0, n1, Nothing}
                        hist_dat_id(newParam)
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
            End Try
            Try
                varios_cierre(Cod_Cuenta_mst, num_part, userI, particionI)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Varios Cierre 2 - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
            End Try
            ' Same 15-slot layout as the matched payload, labelled by the event description
            ' instead of a user name.
            Dim group_sms_whats_2 As String() = {Cod_Cuenta_mst, userI, particionI, listParti, fechahora, Nevent, Descripevent & " - (" & Codevent & ")", num_part, Codevent, "", "", notify_user_ubic_prime_coac_super(0), notify_user_ubic_prime_coac_super(1), notify_user_ubic_prime_coac_super(2), Nothing}
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(group_sms_whats_2)
' Both the GoTo and the normal fall-through land here, so the recordset is closed on either path.
fin_cierre:
            rs_usuarios.Close()
        Catch ex As Exception
            ' Reached if Open or the closing step fails. State stays 0 when Open never succeeded,
            ' so Close is attempted only on an opened recordset.
            Err.Clear()
            If Not rs_usuarios Is Nothing Then
                If rs_usuarios.State > 0 Then
                    rs_usuarios.Filter = ""
                    rs_usuarios.Close()
                End If
                rs_usuarios = Nothing
            End If
            ' The log line carries account, user, partition, event number and description, so a
            ' failed closing can be traced back to its panel event.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - codigo_SIA_CI_NT_m9 -  " & Cod_Cuenta_mst & " - " & userI & " num_part: " & num_part & " codigo: " & Nevent & " particion:" & particionI & " descrip: " & Descripevent)
        End Try
    End Sub
End Module
