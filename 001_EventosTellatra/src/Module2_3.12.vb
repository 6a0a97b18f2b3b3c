Imports System.Threading
Partial Module Module2_3
    ''' <summary>
    ''' Handles one site-opening event passed as a 15-slot object array. It looks up the account's
    ''' users, finds the first one tied to the reported zone, and records the opening under that
    ''' user's name. If no user is recorded, the fallback block records it under the event
    ''' description instead. Each recorded opening is then followed by varios_apertura and a
    ''' notification thread.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m3_nt_m3_m3 As Object())
        ' Slots 0 and 1 (account and num_part) are the key of the user lookup and of every history
        ' and notification call below.
        Dim codigo_SIA_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(0)
        Dim num_part_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(1)
        Dim codigo_a_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(2)
        Dim zona_aper_m3 As Object = array_apertura_m3_nt_m3_m3(3)
        ' Slot 4 is used as the event text of a normal opening, the one that is neither out of
        ' hours nor past hours.
        Dim fec_cierre_id_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(4)
        ' Slot 5 fills the same history and notification position that the out-of-hours case fills
        ' with the literal "2".
        Dim fec_ap_fin_nt_m3 As Object = array_apertura_m3_nt_m3_m3(5)
        Dim descrip_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(6)
        Dim fec_ap_ini_nt_m3 As Object = array_apertura_m3_nt_m3_m3(7)
        Dim particion_nt_m3 As Object = array_apertura_m3_nt_m3_m3(8)
        Dim avanzado_nt_m3 As Object = array_apertura_m3_nt_m3_m3(9) 'no usado
        Dim pin_user_m3 As Object = array_apertura_m3_nt_m3_m3(10) 'no usado
        Dim x_nuevo_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(11) '"Consigna" si o no vacio
        Dim nuevo_pin_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(12)
        ' Only its length matters here: below three characters the user lookup is attempted, so
        ' Nothing or "" (length 0) allow it.
        Dim restricion_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(13)
        ' Used only as a replacement zone when the reported zone is empty or zero.
        Dim cadena_ap_nt_m3 As Object = array_apertura_m3_nt_m3_m3(14)
        Dim rs_us_apert_m3_nt_m3 As New ADODB.Recordset
        Dim registrado_ap_nt_m3 As Boolean = False
        ' These three strings go out as the last three notification slots, and this method never
        ' fills them, so they are always sent empty.
        Dim msj_sms_apert_m3() As String = {"", "", ""}
        Try
            ' Val("") and Val("0") both give 0, so a missing zone with cadena 5 becomes zone 5,
            ' while zone "3" is kept whatever cadena holds.
            If (Val(zona_aper_m3) = 0) And (cadena_ap_nt_m3 > 0) Then
                zona_aper_m3 = cadena_ap_nt_m3
            End If
            Dim cmd_us_apert_m3 As New ADODB.Command
            ' Appending "" turns a Nothing slot into an empty string, so the parameter below
            ' always gets a String value.
            Dim cuenta_us_apert_m3 As String = codigo_SIA_ap_nt_m3 & ""
            Dim part_us_apert_m3 As String = num_part_ap_nt_m3 & ""
            cmd_us_apert_m3.ActiveConnection = dbs
            cmd_us_apert_m3.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' The declared size is the value's length but never below 1, so "1234" gives size 4
            ' and an empty account still gets size 1.
            cmd_us_apert_m3.Parameters.Append(cmd_us_apert_m3.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_us_apert_m3)), cuenta_us_apert_m3))
            cmd_us_apert_m3.Parameters.Append(cmd_us_apert_m3.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(part_us_apert_m3)), part_us_apert_m3))
            ' The rows are only read, never edited.
            rs_us_apert_m3_nt_m3.Open(cmd_us_apert_m3, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' When either test fails, the loop is skipped entirely and control falls through
                ' to the fallback block, which records the opening with the event description.
                If Len(restricion_ap_nt_m3) < 3 AndAlso verifica_evento(codigo_a_ap_nt_m3, fec_cierre_id_ap_nt_m3) Then 'nuevo 29062018
                    ' Rows are tried in the order the query returns them, and only the first user
                    ' whose zone check passes is recorded.
                    While rs_us_apert_m3_nt_m3.EOF = False '19112016 fix error expected object
                        ' If usr cannot be converted by CInt, the exception goes to the catch
                        ' below, and the fallback block still records the opening.
                        If us_zn1_id(CInt(rs_us_apert_m3_nt_m3.Fields("usr").Value.ToString), zona_aper_m3) Then
                            'segunda option fuera de horario hecho 20082108, modificado toma nueva 28082018
                            If fuera_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) Then
                                ' Out-of-hours is checked before past-hours, so an opening
                                ' matching both is recorded only as out-of-hours.
                                If idioma = "English" Then 'hecho 28072018 toma nueva
                                    ' The description is the user's name followed by the zone in
                                    ' brackets: nombre "Ana" with zone 3 gives "Ana - (3)". Time
                                    ' and date are formatted separately from local Now.
                                    hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "OPENING AFTER HOURS", "2", rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                Else
                                    hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                End If
                                registrado_ap_nt_m3 = True
                                ' Called after the history row is written and before notifications
                                ' start, in every branch of both blocks.
                                varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                                If idioma = "English" Then
                                    ' thread_sms_whats is a module-level field, so each new
                                    ' opening overwrites the reference to the previous
                                    ' notification thread without waiting for it.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' Slot order: account, start time, partition, event label,
                                    ' "2", code, description, num_part, zone, two empty strings,
                                    ' then the three message strings. The Object values are
                                    ' converted to String when the array is built.
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "OPENING AFTER HOURS", "2", codigo_a_ap_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                                Else
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "APERTURA FUERA DE HORARIO", "2", codigo_a_ap_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                                End If
                            Else
                                ' Reached only when the opening is not out of hours.
                                If pasada_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) Then '28062018
                                    If idioma = "English" Then 'hecho 28072018 toma nueva
                                        ' For past-hours openings the fifth history argument is
                                        ' slot 5 instead of "2", matching notification slot 4
                                        ' below.
                                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "OPENING HOURS LAST", fec_ap_fin_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                    Else
                                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "APERTURA PASADA DE HORARIO", fec_ap_fin_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                    End If
                                    registrado_ap_nt_m3 = True
                                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                                    If idioma = "English" Then
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "OPENING HOURS LAST", fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "APERTURA PASADA DE HORARIO", fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                                    End If
                                Else
                                    ' Normal opening: the label is slot 4 as received, so only the
                                    ' closing dispatch text depends on idioma.
                                    If idioma = "English" Then 'hecho 28072018 toma nueva
                                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                    Else
                                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                                    End If
                                    registrado_ap_nt_m3 = True
                                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' No language branch is needed here, since both label slots
                                    ' come straight from the input array.
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, rs_us_apert_m3_nt_m3.Fields("nombre").Value.ToString & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                                End If
                            End If
                            ' Jumping to the label skips the fallback block, so an opening matched
                            ' to a user is recorded once, not twice.
                            GoTo cierre_us_apert_m3
                        End If
                        ' Advances to the next user when the current one is not tied to this zone;
                        ' when EOF is reached with no match, the fallback block runs.
                        rs_us_apert_m3_nt_m3.MoveNext()
                    End While
                End If
            Catch ex As Exception
                ' After logging, execution continues into the fallback block unless a history row
                ' was already written, so an error during the lookup still leaves one history row.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - codigo_SIA_ap_nt_m3 - " & codigo_SIA_ap_nt_m3 & " - " & fec_ap_ini_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_a_ap_nt_m3 & " particion:" & particion_nt_m3 & " descrip: " & descrip_ap_nt_m3)
                If registrado_ap_nt_m3 Then GoTo cierre_us_apert_m3
            End Try
            ' Fallback path: it uses the same classification and calls as the loop, but takes the
            ' description from slot 6 instead of a user's name.
            Try '28062018 toma nueva normalizando la apertura 28072018
                ' Evaluated afresh here, because this block is reached without any result from the
                ' loop above.
                If fuera_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) Then '28062018
                    If idioma = "English" Then 'hecho 28072018 toma nueva
                        ' The description is slot 6 plus the zone: "Panel" with zone 5 gives
                        ' "Panel - (5)".
                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "OPENING AFTER HOURS", "2", descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                    Else
                        hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                    End If
                    ' Same order as in the loop: history row first, then varios_apertura, then the
                    ' notification thread.
                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                    If idioma = "English" Then 'hecho 28072018 toma nueva
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "OPENING AFTER HOURS", "2", codigo_a_ap_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "APERTURA FUERA DE HORARIO", "2", codigo_a_ap_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                    End If
                Else
                    ' Past-hours branch of the fallback, taken only when fuera_apert returned
                    ' false.
                    If pasada_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) Then '28062018
                        If idioma = "English" Then 'hecho 28072018 toma nueva
                            ' The fifth argument is slot 5 again, as in the loop's past-hours
                            ' case.
                            hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "OPENING HOURS LAST", fec_ap_fin_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                        Else
                            hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, "APERTURA PASADA DE HORARIO", fec_ap_fin_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                        End If
                        varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                        If idioma = "English" Then 'hecho 28072018 toma nueva
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "OPENING HOURS LAST", fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                        Else
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, "APERTURA PASADA DE HORARIO", fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                        End If
                    Else
                        ' Normal opening without a matched user: labels come from slots 4 and 5,
                        ' and only the closing text follows idioma.
                        If idioma = "English" Then 'hecho 28072018 toma nueva
                            hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                        Else
                            hist_dat_id(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_a_ap_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", fec_ap_ini_nt_m3, particion_nt_m3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", x_nuevo_ap_nt_m3, nuevo_pin_ap_nt_m3)
                        End If
                        varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3) 'hecho 20082018
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Same 14-slot layout as the other notification starts, with slot 6 text
                        ' as the description.
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m3, fec_ap_ini_nt_m3, particion_nt_m3, fec_cierre_id_ap_nt_m3, fec_ap_fin_nt_m3, codigo_a_ap_nt_m3, descrip_ap_nt_m3 & " - (" & zona_aper_m3 & ")", num_part_ap_nt_m3, zona_aper_m3, "", "", msj_sms_apert_m3(0), msj_sms_apert_m3(1), msj_sms_apert_m3(2)})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' A failure here is logged with "Fuera Apert" so it can be told apart from a
                ' lookup failure, and control then reaches the label below.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m3 & " - " & fec_ap_ini_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_a_ap_nt_m3 & " particion:" & particion_nt_m3 & " descrip: " & descrip_ap_nt_m3)
            End Try
' Both exits meet here: the GoTo after a matched user, and the normal fall-through after the
' fallback block.
cierre_us_apert_m3:
            ' If Close throws, the outer catch runs, checks State and closes again only if the
            ' recordset is still open.
            rs_us_apert_m3_nt_m3.Close()
        Catch ex As Exception
            ' Reached when building or opening the command fails, or when Close fails. An Open
            ' failure means nothing is recorded for this event.
            Err.Clear()
            If (rs_us_apert_m3_nt_m3 IsNot Nothing) Then
                ' A State of 0 means closed, so Close is called only on a recordset that is still
                ' open.
                If rs_us_apert_m3_nt_m3.State > 0 Then
                    ' The Filter is cleared before closing, keeping the cleanup order of the other
                    ' recordset handling.
                    rs_us_apert_m3_nt_m3.Filter = ""
                    rs_us_apert_m3_nt_m3.Close()
                End If
                ' The reference is dropped, so nothing later in this call touches the recordset
                ' again.
                rs_us_apert_m3_nt_m3 = Nothing
            End If
            ' The log line carries the account, start time, num_part, code, partition and
            ' description, so the failed event can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - " & codigo_SIA_ap_nt_m3 & " - " & fec_ap_ini_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_a_ap_nt_m3 & " particion:" & particion_nt_m3 & " descrip: " & descrip_ap_nt_m3)
        End Try
    End Sub
End Module
