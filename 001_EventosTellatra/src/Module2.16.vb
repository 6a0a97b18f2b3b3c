Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports System.ServiceProcess
Partial Module Module2


    ''' <summary>
    ''' Handles a closing event from a 14-slot argument array. It first looks for the user on the
    ''' account and partition whose zone matches, and records the event under that user's name. If
    ''' no user is recorded, it falls back to recording under the event's own text. Either way it
    ''' runs the follow-up closing tasks and starts a notification thread.
    ''' </summary>
    Friend Sub cierre_NT(array_cierre_NT_m0 As Object())

        ' Slots 0 to 13 are read by position, so callers must fill the array in exactly this order
        ' and with at least 14 elements.
        Dim codigo_SIA_CI_NT_m0 = array_cierre_NT_m0(0)
        Dim num_part = array_cierre_NT_m0(1)
        Dim inp = array_cierre_NT_m0(2)
        Dim zn1_id = array_cierre_NT_m0(3)
        Dim descrip = array_cierre_NT_m0(4)
        Dim part_empresa = array_cierre_NT_m0(5)
        Dim text = array_cierre_NT_m0(6)
        Dim sql_cierre = array_cierre_NT_m0(7)
        Dim cod_part_hist = array_cierre_NT_m0(8)
        Dim bd_hist = array_cierre_NT_m0(9)
        Dim proc_id_hstc = array_cierre_NT_m0(10)
        Dim external_phone = array_cierre_NT_m0(11)
        Dim procedimiento_schedule_m0 = array_cierre_NT_m0(12)
        Dim condicion = array_cierre_NT_m0(13)

        ' Opened below and closed either at fin_2 or in the outer Catch.
        Dim usuarios_cierre As New ADODB.Recordset
        ' Only the first three slots are ever read here, and they go to the notification thread as
        ' three empty strings.
        Dim array_zona_name_text() As String = {"", "", "", Nothing}

        Try
            ' A zone that Val reads as 0, such as an empty string, is replaced by condicion when
            ' that is positive. For example, zn1_id "" with condicion 5 becomes 5, and the user
            ' label then reads "name - (5)".
            If Val(zn1_id) = 0 And condicion > 0 Then
                zn1_id = condicion
            End If

            Dim cmd_usuarios As New ADODB.Command
            cmd_usuarios.ActiveConnection = dbs
            cmd_usuarios.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Both filters are bound as adVarChar parameters of up to 255 characters, so each
            ' value is converted to a string first.
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(codigo_SIA_CI_NT_m0)))
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(num_part)))
            ' A read-only cursor, because the rows are only scanned forward to find a user name.
            usuarios_cierre.Open(cmd_usuarios, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' The per-user search runs only when the schedule procedure is shorter than three
                ' characters; Len of Nothing is 0, so a missing value qualifies. Otherwise control
                ' goes straight to the fallback recording below.
                If Len(procedimiento_schedule_m0) < 3 Then
                    If verifica_evento(inp, descrip) Then
                        ' Scans users in recordset order, and the first user whose zone matches
                        ' zn1_id wins.
                        While Not usuarios_cierre.EOF
                            If us_zn1_id(usuarios_cierre.Fields("usr").Value.ToString, zn1_id) Then
                                Try
                                    ' Picks the history description: the fixed "closing time past"
                                    ' text when pasada_cierre reports true, otherwise the event's
                                    ' own descrip. The language setting only changes the wording.
                                    If (pasada_cierre(codigo_SIA_CI_NT_m0, num_part)) Then

                                        If idioma = "English" Then
                                            ' The user label is the "nombre" field followed by the
                                            ' zone in parentheses. Time and date are local,
                                            ' formatted HH:mm:ss and dd/MM/yyyy.
                                            hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", "CLOSING TIME PAST", part_empresa, usuarios_cierre.Fields("nombre").Value.ToString & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", proc_id_hstc, external_phone, Nothing)

                                        Else

                                            hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", "CIERRE PASADO DE HORARIO", part_empresa, usuarios_cierre.Fields("nombre").Value.ToString & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", proc_id_hstc, external_phone, Nothing)

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", descrip, part_empresa, usuarios_cierre.Fields("nombre").Value.ToString & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", proc_id_hstc, external_phone, Nothing)

                                        Else

                                            hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", descrip, part_empresa, usuarios_cierre.Fields("nombre").Value.ToString & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", proc_id_hstc, external_phone, Nothing)

                                        End If

                                    End If

                                Catch ex As Exception
                                    ' Each step has its own Try, so a failed history write still
                                    ' lets the follow-up tasks and the notification run for this
                                    ' user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Pasada Cierre  - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
                                End Try

                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m0, num_part, sql_cierre, cod_part_hist)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Varios Cierre  - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
                                End Try

                                ' thread_sms_whats is a shared field that every call overwrites.
                                ' Each notification runs on its own thread and this method does
                                ' not wait for it.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                ' The notification receives the 15-element string array. Its name
                                ' slot carries the matched user's label, slots 9 and 10 are empty
                                ' strings, and slots 11 to 13 come from array_zona_name_text.
                                thread_sms_whats.Start(New String() {codigo_SIA_CI_NT_m0, sql_cierre, cod_part_hist, descrip, part_empresa, inp, usuarios_cierre.Fields("nombre").Value.ToString & " - (" & zn1_id & ")", num_part, zn1_id, "", "", array_zona_name_text(0), array_zona_name_text(1), array_zona_name_text(2), Nothing})
                                ' Jumps over the fallback block so the event is recorded,
                                ' processed and notified only once.
                                GoTo fin_2
                            End If
                            ' Reached only when the current user's zone does not match.
                            usuarios_cierre.MoveNext()
                        End While
                    End If
                End If

            Catch ex As Exception
                ' An exception anywhere in the user search is logged and swallowed, and execution
                ' continues into the fallback block.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  CierreNT - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
            End Try

            ' The fallback path runs when no user matched, when the schedule procedure was three
            ' characters or longer, when verifica_evento returned false, or after an error in the
            ' search. It mirrors the per-user recording, but labels the event with text instead of
            ' a user name.
            Try
                If (pasada_cierre(codigo_SIA_CI_NT_m0, num_part)) Then

                    If idioma = "English" Then
                        hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", "CLOSING TIME PAST", part_empresa, text & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", proc_id_hstc, external_phone, Nothing)

                    Else

                        hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", "CIERRE PASADO DE HORARIO", part_empresa, text & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", proc_id_hstc, external_phone, Nothing)

                    End If

                Else

                    If idioma = "English" Then
                        hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", descrip, part_empresa, text & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", proc_id_hstc, external_phone, Nothing)

                    Else

                        hist_dat_id_m0(codigo_SIA_CI_NT_m0, num_part, inp & " - (" & bd_hist & ")", descrip, part_empresa, text & " - (" & zn1_id & ")", sql_cierre, cod_part_hist, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", proc_id_hstc, external_phone, Nothing)

                    End If

                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
            End Try

            ' Follow-up closing tasks run on this path as well, so every path that is not
            ' interrupted by an outer error calls varios_cierre once.
            Try
                varios_cierre(codigo_SIA_CI_NT_m0, num_part, sql_cierre, cod_part_hist)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Varios Cierre 2 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
            End Try

            ' Same notification call as the per-user path, with text plus the zone as the name
            ' slot.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(New String() {codigo_SIA_CI_NT_m0, sql_cierre, cod_part_hist, descrip, part_empresa, inp, text & " - (" & zn1_id & ")", num_part, zn1_id, "", "", array_zona_name_text(0), array_zona_name_text(1), array_zona_name_text(2), Nothing})

' Both the matched path and the fallback path end here to release the recordset.
fin_2:
            usuarios_cierre.Close()

        Catch ex As Exception
            ' Reached if the command setup, the recordset open, or the close itself fails. Errors
            ' inside the inner Try blocks never get here.
            Err.Clear()

            ' State greater than 0 means the recordset is still open, so it is closed before the
            ' reference is dropped.
            If Not usuarios_cierre Is Nothing Then
                If usuarios_cierre.State > 0 Then
                    usuarios_cierre.Filter = ""
                    usuarios_cierre.Close()
                End If
                usuarios_cierre = Nothing
            End If

            ' Every log entry carries the account, SQL context, partition, code and text, so each
            ' failing stage can be traced back to its event.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & sql_cierre & " num_part: " & num_part & " codigo: " & inp & " particion:" & cod_part_hist & " descrip: " & text)
        End Try

    End Sub

End Module
