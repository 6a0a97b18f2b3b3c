' Handles a closing event for an account partition by recording it in history, running the closing
' follow-up and starting a background notification. cierre_NT first looks for a user row of the
' account and partition whose id matches the event's user, and if one is found it credits the
' event to that row's name. Otherwise it falls back to the event's own description as the label.
' Both paths call pasada_cierre, hist_dat_id, varios_cierre and then
' verifica_group_sms_mail_notify on a new thread, in that order. Each step has its own Try so that
' one failure does not stop the next. The ADO recordset is opened on the dbs connection and closed
' at fin_cierre, or after an unexpected error in the outer Catch.
Imports System.ServiceProcess
Imports System.Threading
Imports ADODB
Imports Microsoft.VisualBasic.ApplicationServices
Partial Module Module2_5

    ''' <summary>
    ''' The argument must hold at least 14 elements in the order unpacked below. A shorter array
    ''' throws IndexOutOfRangeException before the first Try, so the error reaches the caller
    ''' without being logged.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m5 As Object())

        Dim codigo_SIA_CI_NT_m5 As Object = array_cierre_NT_m5(0)
        Dim num_part As Object = array_cierre_NT_m5(1)
        Dim cod As Object = array_cierre_NT_m5(2)
        Dim usr As Object = array_cierre_NT_m5(3)
        Dim estado As Object = array_cierre_NT_m5(4)
        Dim descrip As Object = array_cierre_NT_m5(5)
        Dim descrip_evento As Object = array_cierre_NT_m5(6)
        Dim descrip_cod As Object = array_cierre_NT_m5(7)
        Dim prioridad As Object = array_cierre_NT_m5(8)
        Dim ref As Object = array_cierre_NT_m5(9)
        Dim imagen As Object = array_cierre_NT_m5(10)
        Dim audio As Object = array_cierre_NT_m5(11)
        Dim codigo_evento_sia_wb As Object = array_cierre_NT_m5(12)
        Dim usr_wb As Object = array_cierre_NT_m5(13)

        Dim rs_verif_eventos_m5 As New Recordset
        ' Indices 0 to 2 are set to empty strings and sent as the three trailing data fields of
        ' each notification array. Index 3 is never read.
        Dim datos_wb(3) As String
        datos_wb(0) = ""
        datos_wb(1) = ""
        datos_wb(2) = ""
        Dim array_grupo_sms_whats_mail As String()

        Try

            ' Falls back to the web user when the event user is not numeric or is zero. For
            ' example, usr "" gives Val 0, so with usr_wb 7 the event is processed as user 7.
            If (Val(usr) = 0 And usr_wb > 0) Then
                usr = usr_wb
            End If

            ' Single quotes are doubled so that values containing an apostrophe stay inside the
            ' SQL literals. The read-only cursor is only walked forward.
            rs_verif_eventos_m5.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(codigo_SIA_CI_NT_m5), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_part), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' The per-user search runs only for short web codes. Nothing, "" or "AB" (length 0
                ' to 2) enter it, while "ABC" goes straight to the generic path below.
                If Len(codigo_evento_sia_wb) < 3 Then

                    ' Events that verifica_evento rejects for this code and state skip the user
                    ' search and use the generic path.
                    If verifica_evento(cod, estado) = True Then

                        Do Until rs_verif_eventos_m5.EOF
                            ' The first row whose usr column us_zn1_id accepts for the event user
                            ' wins, and the loop ends there.
                            If us_zn1_id(rs_verif_eventos_m5!usr.Value.ToString, usr) = True Then

                                Try
                                    ' When pasada_cierre returns True for this account and
                                    ' partition, the state field is replaced by a fixed
                                    ' late-closing text. Otherwise the received estado is kept.
                                    If pasada_cierre(codigo_SIA_CI_NT_m5, num_part) = True Then
                                        ' Any idioma other than "English" writes the Spanish
                                        ' texts.
                                        If idioma = "English" Then
                                            ' The positional fields are account, partition, code,
                                            ' state, description, operator label, code text,
                                            ' priority, time as HH:mm:ss, day-first date, dispatch
                                            ' note, image, audio and a trailing Nothing. A row
                                            ' nombre with user 7 gives the label "nombre - (7)".
                                            hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, "CLOSING TIME PAST", descrip, rs_verif_eventos_m5!nombre.Value.ToString & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imagen, audio, Nothing})

                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, "CIERRE PASADO DE HORARIO", descrip, rs_verif_eventos_m5!nombre.Value.ToString & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imagen, audio, Nothing})

                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, estado, descrip, rs_verif_eventos_m5!nombre.Value.ToString & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imagen, audio, Nothing})

                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, estado, descrip, rs_verif_eventos_m5!nombre.Value.ToString & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imagen, audio, Nothing})

                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Pasada Cierre  - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)

                                End Try

                                ' This Try is separate so that varios_cierre still runs when the
                                ' history write above failed.
                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m5, num_part, descrip_cod, prioridad)

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Varios Cierre  - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)

                                End Try

                                ' The notification array carries the matched row's name in its
                                ' label. The empty strings and datos_wb values fill fixed
                                ' positions before the trailing Nothing.
                                array_grupo_sms_whats_mail = {codigo_SIA_CI_NT_m5, descrip_cod, prioridad, estado, descrip, cod, rs_verif_eventos_m5!nombre.Value.ToString & " - (" & usr & ")", num_part, usr, "", "", datos_wb(0), datos_wb(1), datos_wb(2), Nothing}
                                ' thread_sms_whats is a shared field that is overwritten on every
                                ' call. The thread is started but never joined, so notification
                                ' runs while cierre_NT goes on and returns.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_grupo_sms_whats_mail)
                                ' Jumping past the generic block prevents a second history record
                                ' and a second notification for the same event.
                                GoTo fin_cierre
                            End If
                            rs_verif_eventos_m5.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An error anywhere in the search, such as a missing nombre column, is logged here
                ' and then falls through to the generic path, so the closure is still recorded.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  CierreNT - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)

            End Try

            ' Reached when the web code has three or more characters, verifica_evento rejects the
            ' event, no user row matches, or the search failed. The label is built from
            ' descrip_evento instead of a user row.
            Try
                If pasada_cierre(codigo_SIA_CI_NT_m5, num_part) = True Then
                    If idioma = "English" Then
                        ' ToUniversalTime followed by ToLocalTime gives back the same local
                        ' instant as Now, so the time and date fields hold local clock values.
                        hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, "CLOSING TIME PAST", descrip, descrip_evento & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imagen, audio, Nothing})

                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, "CIERRE PASADO DE HORARIO", descrip, descrip_evento & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imagen, audio, Nothing})

                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, estado, descrip, descrip_evento & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", imagen, audio, Nothing})

                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m5, num_part, cod, estado, descrip, descrip_evento & " - (" & usr & ")", descrip_cod, prioridad, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", imagen, audio, Nothing})

                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)

            End Try

            ' varios_cierre runs here even if the history write of the generic path failed.
            Try
                varios_cierre(codigo_SIA_CI_NT_m5, num_part, descrip_cod, prioridad)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Varios Cierre 2 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)

            End Try

            ' This notification array has the same layout as the one in the per-user path, except
            ' that the label comes from descrip_evento.
            array_grupo_sms_whats_mail = {codigo_SIA_CI_NT_m5, descrip_cod, prioridad, estado, descrip, cod, descrip_evento & " - (" & usr & ")", num_part, usr, "", "", datos_wb(0), datos_wb(1), datos_wb(2), Nothing}
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_grupo_sms_whats_mail)

fin_cierre:
            ' Both paths meet here, so the recordset opened above is closed once on normal
            ' completion.
            rs_verif_eventos_m5.Close()

        Catch ex As Exception
            Err.Clear()
            If Not rs_verif_eventos_m5 Is Nothing Then
                ' Close is attempted only while the recordset is open (State above 0), because
                ' closing a closed ADO recordset raises an error inside this handler.
                If rs_verif_eventos_m5.State > 0 Then
                    rs_verif_eventos_m5.Filter = ""
                    rs_verif_eventos_m5.Close()
                End If
                ' The local reference is cleared after cleanup, and the error is then logged with
                ' the event's identifying fields.
                rs_verif_eventos_m5 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.5 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & descrip_cod & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & descrip_evento)
        End Try

    End Sub

End Module
