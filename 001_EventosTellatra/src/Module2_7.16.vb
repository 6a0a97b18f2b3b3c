Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports ADODB
Imports System.Threading

Partial Module Module2_7

    ''' <summary>
    ''' Takes a positional array describing one closing event and normally produces one history
    ''' record, one run of varios_cierre and one notification thread. These are either for the first
    ''' accepted user of the account and partition or, when no user qualifies, for the event's own
    ''' description. Each step has its own Try, so a failed history write still lets the closing
    ''' routines and the notification run.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m7 As Object())
        ' Items are read by position only, so callers must keep this order of fourteen values
        ' (indexes 0 to 13).
        Dim codigo_SIA_CI_NT_m7 As Object = array_cierre_NT_m7(0)
        Dim num_part As Object = array_cierre_NT_m7(1)
        Dim cod_evento As Object = array_cierre_NT_m7(2)
        Dim nombre As Object = array_cierre_NT_m7(3)
        Dim des_regional As Object = array_cierre_NT_m7(4)
        Dim codigo_regional As Object = array_cierre_NT_m7(5)
        Dim descripcion As Object = array_cierre_NT_m7(6)
        Dim part As Object = array_cierre_NT_m7(7)
        Dim particion As Object = array_cierre_NT_m7(8)
        Dim array_vacio As Object = array_cierre_NT_m7(9)
        Dim zona_rec_abs As Object = array_cierre_NT_m7(10)
        Dim numero_recurso_abs As Object = array_cierre_NT_m7(11)
        Dim tipo_rec_sistema As Object = array_cierre_NT_m7(12)
        Dim zona_rec_sis As Object = array_cierre_NT_m7(13)

        Dim rs_aux_NT_m7 As New Recordset
        ' Four slots are created and only 0 to 2 are set, all to empty strings; nothing below
        ' fills them, so notification items 11 to 13 are always empty strings.
        Dim sendingArrayObj_m7(3) As String
        Dim send_group_regional_m7() As String

        sendingArrayObj_m7(0) = ""
        sendingArrayObj_m7(1) = ""
        sendingArrayObj_m7(2) = ""

        Try
            ' Val gives 0 for "", "0" or text that does not start with a number, so, for example,
            ' nombre "" with zona_rec_sis 7 makes nombre 7 and the history text ends in "- (7)".
            ' VB's And evaluates both sides.
            If Val(nombre) = 0 And zona_rec_sis > 0 Then
                nombre = zona_rec_sis
            End If

            Dim cmd_usuarios_m7 As New ADODB.Command
            cmd_usuarios_m7.ActiveConnection = dbs
            ' The two ? placeholders are bound by position, so the Append order below must stay
            ' account first, then partition number; both are sent as strings of up to 255
            ' characters.
            cmd_usuarios_m7.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_usuarios_m7.Parameters.Append(cmd_usuarios_m7.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, CStr(codigo_SIA_CI_NT_m7)))
            cmd_usuarios_m7.Parameters.Append(cmd_usuarios_m7.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
            ' The rows are only read and walked forward.
            rs_aux_NT_m7.Open(cmd_usuarios_m7, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' A resource type of three or more characters skips the user search entirely, as
                ' does an event that verifica_evento rejects; both cases fall through to the
                ' description-based record after this block.
                If Not Len(tipo_rec_sistema) > 2 Then
                    If verifica_evento(cod_evento, des_regional) Then
                        ' The cursor advances only when a user is rejected, because an accepted
                        ' user leaves the loop through GoTo; with no accepted user the loop ends
                        ' at EOF.
                        Do While Not rs_aux_NT_m7.EOF
                            ' CInt throws on a usr value that is not numeric; the catch below logs
                            ' it and control falls through to the description-based path.
                            If us_zn1_id(CInt(rs_aux_NT_m7.Fields("usr").Value.ToString()), nombre) Then

                                Try
                                    ' When pasada_cierre returns True, the history event text is
                                    ' the fixed closing-past-schedule label instead of
                                    ' des_regional. The language test matches only exactly
                                    ' "English"; any other value writes Spanish text.
                                    If pasada_cierre(codigo_SIA_CI_NT_m7, num_part) Then 'En caso de que se ingrese un codigo qe coincidan y se registre dos veces
                                        If idioma = "English" Then
                                            ' Time and date are written as separate local strings,
                                            ' 24-hour HH:mm:ss and day-first dd/MM/yyyy. The name
                                            ' column joins the user's nombre field with the zone,
                                            ' e.g. user "Guard" in zone 3 gives "Guard - (3)".
                                            hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, "CLOSING TIME PAST", codigo_regional, rs_aux_NT_m7.Fields("nombre").Value.ToString() & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_rec_abs, numero_recurso_abs, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, "CIERRE PASADO DE HORARIO", codigo_regional, rs_aux_NT_m7.Fields("nombre").Value.ToString() & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_rec_abs, numero_recurso_abs, Nothing)
                                        End If
                                    Else 'Agrga una pasada y registra
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, des_regional, codigo_regional, rs_aux_NT_m7.Fields("nombre").Value.ToString() & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_rec_abs, numero_recurso_abs, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, des_regional, codigo_regional, rs_aux_NT_m7.Fields("nombre").Value.ToString() & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_rec_abs, numero_recurso_abs, Nothing)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failed history write is only logged; the closing routines
                                    ' and the notification below still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Pasada Cierre  - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
                                End Try

                                Try
                                    ' Runs whatever the outcome of the history write, inside its
                                    ' own handler so that the notification is still started.
                                    varios_cierre(codigo_SIA_CI_NT_m7, num_part, part, particion)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Varios Cierre  - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
                                End Try

                                ' ReDim(14) gives 15 slots (0 to 14); 0 to 13 are filled and 14
                                ' stays Nothing. Slot 6 carries the same display text written to
                                ' history and slot 8 the zone alone.
                                ReDim send_group_regional_m7(14)
                                send_group_regional_m7(0) = codigo_SIA_CI_NT_m7
                                send_group_regional_m7(1) = part
                                send_group_regional_m7(2) = particion
                                send_group_regional_m7(3) = des_regional
                                send_group_regional_m7(4) = codigo_regional
                                send_group_regional_m7(5) = cod_evento
                                send_group_regional_m7(6) = rs_aux_NT_m7.Fields("nombre").Value.ToString() & " - (" & nombre & ")"
                                send_group_regional_m7(7) = num_part
                                send_group_regional_m7(8) = nombre
                                send_group_regional_m7(9) = ""
                                send_group_regional_m7(10) = ""
                                send_group_regional_m7(11) = sendingArrayObj_m7(0)
                                send_group_regional_m7(12) = sendingArrayObj_m7(1)
                                send_group_regional_m7(13) = sendingArrayObj_m7(2)
                                ' The notification runs on a new thread that receives the array as
                                ' its start parameter, so this method does not wait for SMS or
                                ' e-mail. The shared thread_sms_whats field is reassigned to the
                                ' newest thread every time.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(send_group_regional_m7)
                                ' Jumps past the fallback, so only the first accepted user is
                                ' recorded and notified.
                                GoTo cerrar_rs
                            Else
                                rs_aux_NT_m7.MoveNext()
                            End If
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An error in the user search is logged, then control continues into the fallback
                ' below rather than leaving the method.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  CierreNT - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
            End Try

            ' Reached when no user was accepted, the event was rejected, the resource type was
            ' long, or the search failed. It repeats the history, closing and notification steps
            ' but names the event by descripcion instead of a user.
            Try
                If pasada_cierre(codigo_SIA_CI_NT_m7, num_part) Then 'En caso de que se ingrese un codigo qe coincidan y se registre dos veces
                    If idioma = "English" Then
                        ' Same labelling rule as the user path, e.g. descripcion "Panel" in zone 3
                        ' gives "Panel - (3)".
                        hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, "CLOSING TIME PAST", codigo_regional, descripcion & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_rec_abs, numero_recurso_abs, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, "CIERRE PASADO DE HORARIO", codigo_regional, descripcion & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_rec_abs, numero_recurso_abs, Nothing)
                    End If
                Else 'Agrga una pasada y registra
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, des_regional, codigo_regional, descripcion & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_rec_abs, numero_recurso_abs, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m7, num_part, cod_evento, des_regional, codigo_regional, descripcion & " - (" & nombre & ")", part, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_rec_abs, numero_recurso_abs, Nothing)
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
            End Try

            Try
                ' Runs after the fallback history write whether or not it succeeded.
                varios_cierre(codigo_SIA_CI_NT_m7, num_part, part, particion)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Varios Cierre 2 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
            End Try

            ReDim send_group_regional_m7(14)
            send_group_regional_m7(0) = codigo_SIA_CI_NT_m7
            send_group_regional_m7(1) = part
            send_group_regional_m7(2) = particion
            send_group_regional_m7(3) = des_regional
            send_group_regional_m7(4) = codigo_regional
            send_group_regional_m7(5) = cod_evento
            ' Here the display text comes from descripcion, not from a user row, so this
            ' notification carries no user name.
            send_group_regional_m7(6) = descripcion & " - (" & nombre & ")"
            send_group_regional_m7(7) = num_part
            send_group_regional_m7(8) = nombre
            send_group_regional_m7(9) = ""
            send_group_regional_m7(10) = ""
            send_group_regional_m7(11) = sendingArrayObj_m7(0)
            send_group_regional_m7(12) = sendingArrayObj_m7(1)
            send_group_regional_m7(13) = sendingArrayObj_m7(2)
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(send_group_regional_m7)

' Both paths end here. The recordset is closed at this point only when no error reached the outer
' handler.
cerrar_rs:
            rs_aux_NT_m7.Close()

        Catch ex As Exception
            Err.Clear()
            ' A State above zero means the recordset is not closed (adStateClosed is 0), so only
            ' an opened recordset is closed. Its filter is cleared first and the reference is then
            ' dropped.
            If rs_aux_NT_m7 IsNot Nothing Then
                If rs_aux_NT_m7.State > 0 Then
                    rs_aux_NT_m7.Filter = ""
                    rs_aux_NT_m7.Close()
                End If
                rs_aux_NT_m7 = Nothing
            End If
            ' This log covers failures outside the inner handlers, such as building or opening the
            ' query or the opening comparison. In those cases nothing has been recorded or
            ' notified.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & part & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descripcion)
        End Try

    End Sub

End Module
