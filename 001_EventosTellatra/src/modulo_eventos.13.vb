' Handles an opening event by turning a 15-element argument array into a history record and a
' notification, labelled with the name of a matching user when one is found. Users are looked up
' by account and partition, and only when the port value is shorter than three characters and
' verifica_evento accepts the code is the first row accepted by us_zn1_id used for the label. If
' no user path records the event, a fallback labels it with the event's own description. In both
' paths fuera_apert is tested before pasada_apert, choosing an after-hours, late or ordinary
' opening; the event is written through hist_dat_id, passed to varios_apertura, and handed to
' verifica_group_sms_mail_notify on a new thread. The fixed texts follow idioma, English or
' Spanish, and the recordset is always released at the end.
Imports System.Threading

Partial Public Class modulo_eventos

    ''' <summary>
    ''' Expects at least 15 elements in a fixed order; each one is read by index, so any reordering
    ''' by the caller shifts every field below.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m2_nt_m2_m2 As Object())
        'Apertura normal txt Module2
        Dim cuenta_mst As Object = array_apertura_m2_nt_m2_m2(0)
        Dim num_part As Object = array_apertura_m2_nt_m2_m2(1)
        Dim codigo_SIA_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(2)
        Dim zona_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(3)
        Dim descrip_SIA_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(4)
        Dim prioridad_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(5)
        Dim descrip_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(6)
        Dim ip_receptora_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(7)
        Dim particion_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(8)
        Dim version_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(9)
        Dim zn_b_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(10)
        Dim nombre_rec_nt_m2 As Object = array_apertura_m2_nt_m2_m2(11)
        Dim status_rec_nt_m2 As Object = array_apertura_m2_nt_m2_m2(12)
        Dim puerto_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(13)
        Dim mini_ap_nt_m2 As Object = array_apertura_m2_nt_m2_m2(14)
        '
        Dim rsm As New ADODB.Recordset
        ' Set once a user-labelled event has been written, so the first error handler knows
        ' whether the fallback would record the same event twice.
        Dim registrado_ap_nt_m2 As Boolean = False
        ' The three filled slots are sent unchanged as empty strings in each notification array;
        ' the fourth slot is never read here.
        Dim datos_eve(3) As String
        datos_eve(0) = ""
        datos_eve(1) = ""
        datos_eve(2) = ""
        '
        Try
            ' A zone that reads as numeric zero is replaced by the second zone value when that
            ' value is positive, for example zone "000" with mini 7 becomes 7, which is then used
            ' for user matching and shown in the labels.
            If Val(zona_ap_nt_m2) = 0 And mini_ap_nt_m2 > 0 Then
                zona_ap_nt_m2 = mini_ap_nt_m2
            End If
            rsm = New ADODB.Recordset
            Dim cmd_usuarios As New ADODB.Command
            cmd_usuarios.ActiveConnection = dbs
            ' Both values are sent as bound parameters rather than concatenated into the SQL text,
            ' with each one converted to a string of up to 255 characters.
            cmd_usuarios.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(cuenta_mst)))
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
            rsm.Open(cmd_usuarios, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The user lookup is skipped when the port value has three or more characters (for
                ' example "12" passes, "501" does not) or when verifica_evento rejects the code
                ' and description; in those cases control goes straight to the fallback.
                If Len(puerto_ap_nt_m2) < 3 AndAlso verifica_evento(codigo_SIA_ap_nt_m2, descrip_SIA_ap_nt_m2) = True Then
                    While rsm.EOF = False
                        ' Rows are visited in recordset order and only the first one for which
                        ' us_zn1_id returns True for that user and zone is used; later rows are
                        ' never examined.
                        If us_zn1_id(rsm.Fields("usr").Value.ToString(), zona_ap_nt_m2) = True Then
                            ' After-hours is checked first, so an opening that fuera_apert and
                            ' pasada_apert would both flag is recorded only as after-hours.
                            If fuera_apert(cuenta_mst, num_part) = True Then
                                If idioma = "English" Then
                                    ' History layout is account, partition number, code, event
                                    ' text, priority, user name with the zone in parentheses,
                                    ' receiver IP, partition, local time, local date, dispatch
                                    ' note, receiver name, receiver status and a final Nothing;
                                    ' after-hours events always carry priority "2" instead of the
                                    ' incoming one.
                                    Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "OPENING AFTER HOURS", "2", rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento_en)
                                Else
                                    Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "APERTURA FUERA DE HORARIO", "2", rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento)
                                End If
                                ' Marked before the follow-up calls, so an error in
                                ' varios_apertura or in starting the thread still prevents the
                                ' fallback from writing a second history row.
                                registrado_ap_nt_m2 = True
                                varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                                If idioma = "English" Then
                                    ' Notification layout differs from the history layout: IP and
                                    ' partition come right after the account, the code follows the
                                    ' priority, and the partition number and zone appear further
                                    ' along.
                                    Dim datos_dispa_en As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                                    ' Each event gets its own thread, and the shared
                                    ' thread_sms_whats field only refers to the most recently
                                    ' started one.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(datos_dispa_en)
                                Else
                                    Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(datos_dispa)
                                End If
                            ElseIf pasada_apert(cuenta_mst, num_part) = True Then
                                If idioma = "English" Then
                                    Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "OPENING HOURS LAST", prioridad_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento_en)
                                Else
                                    Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "APERTURA PASADA DE HORARIO", prioridad_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento)
                                End If
                                registrado_ap_nt_m2 = True
                                varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                                If idioma = "English" Then
                                    Dim datos_dispa_en As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "OPENING HOURS LAST", prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(datos_dispa_en)
                                Else
                                    Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "APERTURA PASADA DE HORARIO", prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(datos_dispa)
                                End If
                            Else
                                ' Ordinary openings use the event description received from the
                                ' panel instead of a fixed text.
                                If idioma = "English" Then
                                    Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento_en)
                                Else
                                    Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                                    hist_dat_id(nombre_evento)
                                End If
                                registrado_ap_nt_m2 = True
                                varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                                ' Only the history text depends on idioma here; the notification
                                ' array for an ordinary opening is the same in both languages.
                                Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, rsm.Fields("nombre").Value.ToString() & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(datos_dispa)
                            End If
                            ' Leaving the loop this way runs the Finally block below, which closes
                            ' and clears the recordset, and then skips the whole fallback block.
                            GoTo fin_apertura
                        End If
                        rsm.MoveNext()
                    End While
                End If
                ' Reached when no row matched or the lookup was skipped; the recordset is closed
                ' here before execution falls into the fallback.
                If rsm Is Nothing = False Then If rsm.State > 0 Then rsm.Close()
            Catch ex As Exception
                Err.Clear()
                ' After logging, execution continues into the fallback block unless the user's
                ' history row was already written. An error during the user lookup therefore still
                ' records and notifies the event, using the panel description.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - codigo_SIA_ap_nt_m2 - " & cuenta_mst & " - " & ip_receptora_ap_nt_m2 & " num_part: " & num_part & " codigo: " & codigo_SIA_ap_nt_m2 & " particion:" & particion_ap_nt_m2 & " descrip: " & descrip_ap_nt_m2)
                ' Closes the recordset before the decision to jump or continue, so it is released
                ' on both branches of the error path.
                If rsm Is Nothing = False Then If rsm.State > 0 Then rsm.Close()
                ' Once the user-labelled row exists, the error only ends the method; without it
                ' the event would be written again by the fallback.
                If registrado_ap_nt_m2 Then GoTo fin_apertura
            Finally
                ' Runs on every exit from the block, including the jump to the label, so the
                ' recordset is always Nothing after this point.
                If rsm Is Nothing = False Then If rsm.State > 0 Then rsm.Close()
                rsm = Nothing
            End Try
            '
            Try
                ' Fallback mirrors the user path's three-way choice and field order, but labels
                ' the event with the received description and the zone instead of a user name, and
                ' never sets the registered flag.
                If fuera_apert(cuenta_mst, num_part) = True Then
                    If idioma = "English" Then
                        Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "OPENING AFTER HOURS", "2", descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento_en)
                    Else
                        Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento)
                    End If
                    ' Called once for whichever case was chosen, after the history row and before
                    ' the notification thread, matching the order used in the user path.
                    varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                    If idioma = "English" Then
                        Dim datos_dispa_en As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(datos_dispa_en)
                    Else
                        Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(datos_dispa)
                    End If
                ElseIf pasada_apert(cuenta_mst, num_part) = True Then
                    If idioma = "English" Then
                        Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "OPENING HOURS LAST", prioridad_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento_en)
                    Else
                        Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, "APERTURA PASADA DE HORARIO", prioridad_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento)
                    End If
                    varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                    If idioma = "English" Then
                        Dim datos_dispa_en As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "OPENING HOURS LAST", prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(datos_dispa_en)
                    Else
                        Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, "APERTURA PASADA DE HORARIO", prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(datos_dispa)
                    End If
                Else
                    If idioma = "English" Then
                        Dim nombre_evento_en As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento_en)
                    Else
                        Dim nombre_evento As String() = {cuenta_mst, num_part, codigo_SIA_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", ip_receptora_ap_nt_m2, particion_ap_nt_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nombre_rec_nt_m2, status_rec_nt_m2, Nothing}
                        hist_dat_id(nombre_evento)
                    End If
                    varios_apertura(cuenta_mst, num_part, ip_receptora_ap_nt_m2, particion_ap_nt_m2)
                    ' As in the user path, the ordinary-opening notification uses the same array
                    ' whatever the language.
                    Dim datos_dispa As String() = {cuenta_mst, ip_receptora_ap_nt_m2, particion_ap_nt_m2, descrip_SIA_ap_nt_m2, prioridad_ap_nt_m2, codigo_SIA_ap_nt_m2, descrip_ap_nt_m2 & " - (" & zona_ap_nt_m2 & ")", num_part, zona_ap_nt_m2, "", "", datos_eve(0), datos_eve(1), datos_eve(2), Nothing}
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(datos_dispa)
                End If
            Catch ex As Exception
                Err.Clear()
                ' An error here is logged under a different tag from the lookup errors, and any
                ' steps already done, such as the history row, are not undone.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - Fuera Apert " & cuenta_mst & " - " & ip_receptora_ap_nt_m2 & " num_part: " & num_part & " codigo: " & codigo_SIA_ap_nt_m2 & " particion:" & particion_ap_nt_m2 & " descrip: " & descrip_ap_nt_m2)
            End Try
' Target of both jumps that skip the fallback; normal flow also arrives here after the fallback.
fin_apertura:
            ' By this point the inner Finally has already set the recordset to Nothing, and the
            ' Nothing test keeps this Close from running on a released reference.
            If rsm Is Nothing = False Then If rsm.State > 0 Then rsm.Close()
        Catch ex As Exception
            ' Outer handler for errors outside the two inner blocks, such as a failing parameter
            ' or Open call or an invalid zone comparison; it clears the legacy Err state and logs
            ' the error.
            Err.Clear()
            If rsm Is Nothing = False Then
                If rsm.State > 0 Then
                    ' Any filter is cleared before closing the recordset.
                    rsm.Filter = ""
                    rsm.Close()
                End If
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - " & cuenta_mst & " - " & ip_receptora_ap_nt_m2 & " num_part: " & num_part & " codigo: " & codigo_SIA_ap_nt_m2 & " particion:" & particion_ap_nt_m2 & " descrip: " & descrip_ap_nt_m2)
        Finally
            ' Runs on every path, so the method never keeps a reference to the recordset after it
            ' returns.
            rsm = Nothing
        End Try
    End Sub

End Class
