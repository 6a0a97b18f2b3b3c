' Handles a closing event for an account and partition by writing a history entry, running closing
' follow-up and starting a background notification. It first searches the account's users for one
' whose zone check matches the event zone. On the first match it labels the entry with that user's
' name; otherwise it writes one fallback entry labelled with the zone description. Both paths call
' pasada_cierre to choose the label, then call varios_cierre, then pass a string array to
' verifica_group_sms_mail_notify through the module-level thread_sms_whats. Each step has its own
' Try, so a failure in one step is logged and the next step still runs.
Imports System.ServiceProcess


Imports System.Threading




Partial Module Module2_7

    ''' <summary>
    ''' The array is unpacked before the Try, so an array with fewer than 14 elements throws to the
    ''' caller instead of being logged here.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m7 As Object())
        Dim codigo_SIA_CI_NT_m7 As Object = array_cierre_NT_m7(0)
        Dim num_part As Object = array_cierre_NT_m7(1)
        Dim ev_code_m7 As Object = array_cierre_NT_m7(2)
        Dim zn As Object = array_cierre_NT_m7(3)
        Dim de_ev_m7 As Object = array_cierre_NT_m7(4)
        Dim ev_descrip As Object = array_cierre_NT_m7(5)
        Dim zn_descrip As Object = array_cierre_NT_m7(6)
        Dim descrip As Object = array_cierre_NT_m7(7)
        Dim part_n As Object = array_cierre_NT_m7(8)
        Dim zn_id As Object = array_cierre_NT_m7(9)
        Dim adds As Object = array_cierre_NT_m7(10)
        Dim ands As Object = array_cierre_NT_m7(11)
        Dim batery As Object = array_cierre_NT_m7(12)
        Dim tiempo_fut As Object = array_cierre_NT_m7(13)


        ' Opened inside the Try and closed either at cerrar_rs or in the outer Catch, so both the
        ' matched-user path and the fallback path release it.
        Dim rs_us As New ADODB.Recordset

        ' Only the first three elements are forwarded to the notification thread, each as an empty
        ' string; the fourth slot is not read here.
        Dim tipo_ev_selec_m7_person() As String = {"", "", "", Nothing}

        Try

            ' Val reads a leading number, so "0", "" or "abc" all count as zero. For example, zn
            ' "0" with tiempo_fut 5 makes zn 5, which is then used for the zone check, the labels
            ' and the notification. A zone of "03" gives 3 and is kept.
            If Val(zn) = 0 And tiempo_fut > 0 Then
                zn = tiempo_fut
            End If

            Dim cmd_us As New ADODB.Command
            cmd_us.ActiveConnection = dbs
            ' Binds the account and partition as string parameters of up to 255 characters rather
            ' than splicing them into the SQL text.
            cmd_us.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_us.Parameters.Append(cmd_us.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(codigo_SIA_CI_NT_m7)))
            cmd_us.Parameters.Append(cmd_us.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
            rs_us.Open(cmd_us, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Len of Nothing is 0, so a missing value passes. A value of three or more
                ' characters skips the user search, and the fallback below writes the entry
                ' instead.
                If Len(batery) < 3 Then

                    ' When verifica_evento returns False, no user is considered and control falls
                    ' through to the fallback.
                    If verifica_evento(ev_code_m7, de_ev_m7) = True Then

                        Do While Not rs_us.EOF

                            ' Only the first user whose zone check passes is used; the branch
                            ' jumps to cerrar_rs, so later rows are never examined.
                            If us_zn1_id(rs_us.Fields("usr").Value.ToString, zn) = True Then

                                Try
                                    ' True writes the fixed past-closing-time text as the event
                                    ' label, and False keeps de_ev_m7. The entry names the user
                                    ' with the zone in parentheses, e.g. "nombre - (5)".
                                    If pasada_cierre(codigo_SIA_CI_NT_m7, num_part) = True Then

                                        ' History array order: account, partition, event code,
                                        ' label, event description, who/zone, description, part_n,
                                        ' local time HH:mm:ss, local date dd/MM/yyyy, a dispatch
                                        ' note in the configured language, adds, ands, and a
                                        ' trailing Nothing.
                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, "CLOSING TIME PAST", ev_descrip, rs_us.Fields("nombre").Value.ToString & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", adds, ands, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, "CIERRE PASADO DE HORARIO", ev_descrip, rs_us.Fields("nombre").Value.ToString & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", adds, ands, Nothing})

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, de_ev_m7, ev_descrip, rs_us.Fields("nombre").Value.ToString & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", adds, ands, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, de_ev_m7, ev_descrip, rs_us.Fields("nombre").Value.ToString & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", adds, ands, Nothing})

                                        End If

                                    End If
                                Catch ex As Exception
                                    ' The error is logged and processing continues, so
                                    ' varios_cierre and the notification still run for the matched
                                    ' user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Pasada Cierre  - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
                                End Try
                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m7, num_part, descrip, part_n)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Varios Cierre  - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
                                End Try

                                ' thread_sms_whats is shared at module level, so each call
                                ' replaces the previous thread reference. The thread gets a
                                ' 15-element array whose two blank slots and three person slots
                                ' are empty strings.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() _
                                    {codigo_SIA_CI_NT_m7, descrip, part_n, de_ev_m7, ev_descrip, ev_code_m7, rs_us.Fields("nombre").Value.ToString & " - (" & zn & ")", num_part, zn, "", "", tipo_ev_selec_m7_person(0), tipo_ev_selec_m7_person(1), tipo_ev_selec_m7_person(2), Nothing})

                                ' Jumping past the fallback block avoids a second history entry, a
                                ' second varios_cierre call and a second notification for the same
                                ' event.
                                GoTo cerrar_rs

                            End If

                            rs_us.MoveNext()

                        Loop

                    End If

                End If

            Catch ex As Exception
                ' Any exception that escapes the user search is logged here, and the fallback
                ' block below then runs.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  CierreNT - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
            End Try

            ' Reached when no user matched, the battery or event check failed, or the search
            ' threw. It repeats the matched path but labels the entry with zn_descrip instead of a
            ' user name.
            Try

                If pasada_cierre(codigo_SIA_CI_NT_m7, num_part) = True Then

                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, "CLOSING TIME PAST", ev_descrip, zn_descrip & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", adds, ands, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, "CIERRE PASADO DE HORARIO", ev_descrip, zn_descrip & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", adds, ands, Nothing})

                    End If

                Else

                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, de_ev_m7, ev_descrip, zn_descrip & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", adds, ands, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m7, num_part, ev_code_m7, de_ev_m7, ev_descrip, zn_descrip & " - (" & zn & ")", descrip, part_n, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", adds, ands, Nothing})

                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
            End Try
            Try
                varios_cierre(codigo_SIA_CI_NT_m7, num_part, descrip, part_n)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  Varios Cierre 2 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
            End Try

            ' Same notification as the matched path, with zn_descrip in place of the user name.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(New String() _
                {codigo_SIA_CI_NT_m7, descrip, part_n, de_ev_m7, ev_descrip, ev_code_m7, zn_descrip & " - (" & zn & ")", num_part, zn, "", "", tipo_ev_selec_m7_person(0), tipo_ev_selec_m7_person(1), tipo_ev_selec_m7_person(2), Nothing})

' Reached both by the jump from a matched user and by falling through after the fallback, so the
' recordset is closed once in either case.
cerrar_rs:
            rs_us.Close()

        Catch ex As Exception
            ' Checks the state before closing, because calling Close on an already closed ADO
            ' recordset would raise again inside this handler.
            Err.Clear()
            If rs_us IsNot Nothing Then
                If rs_us.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_us.Filter = ""
                    rs_us.Close()
                End If
                rs_us = Nothing
            End If

            ' The log text carries the account, partition, event code, partition name and
            ' descriptions, so the failing event can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - codigo_SIA_CI_NT_m7 -  " & codigo_SIA_CI_NT_m7 & " - " & descrip & " num_part: " & num_part & " codigo: " & ev_code_m7 & " particion:" & part_n & " descrip: " & zn_descrip)
        End Try


    End Sub

End Module
