' Handles a closing event for one account and partition. It looks up that account's users, and if
' a user matches the event group it records the event under that user's name. Otherwise it records
' it under the event description. Both paths then call varios_cierre and start a background
' notification thread with a 15-slot string array. The history text and label follow the global
' idioma setting. Every sub-step has its own Try, so a failure is written to errors_log and the
' rest of the sequence still runs.
Imports ADODB
Imports System.Data.SqlClient
Partial Module Module2_8
    ''' <summary>
    ''' The caller must pass at least 14 elements in a fixed order (index 0 is the account code, 1
    ''' the partition number, 2 the device code, 3 the group, and so on up to 13, the user
    ''' fallback); a shorter array throws on unpacking before any Try is entered.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m8 As Object())
        Dim codigo_SIA_CI_NT_m8 = array_cierre_NT_m8(0)
        Dim num_particion_m8 = array_cierre_NT_m8(1)
        Dim codigo_dispositivo_m8 = array_cierre_NT_m8(2)
        Dim grp_m8 = array_cierre_NT_m8(3)
        Dim numero_evento_m8 = array_cierre_NT_m8(4)
        Dim nombre_evento_m8 = array_cierre_NT_m8(5)
        Dim descripcion_evento_m8 = array_cierre_NT_m8(6)
        Dim macro_m8 = array_cierre_NT_m8(7)
        Dim particion_m8 = array_cierre_NT_m8(8)
        Dim nombre_dispositivo_m8 = array_cierre_NT_m8(9)
        Dim add2_m8 = array_cierre_NT_m8(10)
        Dim bytes_historico_m8 = array_cierre_NT_m8(11)
        Dim bchc = array_cierre_NT_m8(12)
        Dim usr_CA = array_cierre_NT_m8(13)
        Dim rec_cierre_vi As New Recordset
        ' Declared with upper bound 3, so it has four slots; only slots 0 to 2 are set and
        ' forwarded into the notification array.
        Dim ara_adicional_arg2(3) As String
        ara_adicional_arg2(0) = ""
        ara_adicional_arg2(1) = ""
        ara_adicional_arg2(2) = ""
        Try
            ' Val treats a group of "0", "" or non-numeric text as 0, so with usr_CA = 5 the group
            ' becomes 5 and the descriptions below read "<name> - (5)".
            If Val(grp_m8) = 0 And usr_CA > 0 Then
                grp_m8 = usr_CA
            End If
            Dim cmd_cierre_vi As New ADODB.Command
            cmd_cierre_vi.ActiveConnection = dbs
            ' Parameters are bound positionally to the two ? markers, so they must be appended in
            ' this order: account, then partition, both sent as text.
            cmd_cierre_vi.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_cierre_vi.Parameters.Append(cmd_cierre_vi.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, "" & codigo_SIA_CI_NT_m8))
            cmd_cierre_vi.Parameters.Append(cmd_cierre_vi.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, "" & num_particion_m8))
            ' Opened read-only; the loop only reads fields and moves forward.
            rec_cierre_vi.Open(cmd_cierre_vi, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' Len of Nothing or "" is 0, so a missing bchc still enters; a value of 3 or more
                ' characters, such as "ABC", skips the user search and goes straight to the
                ' description-based path below.
                If Len(bchc) < 3 Then
                    If verifica_evento(codigo_dispositivo_m8, numero_evento_m8) Then
                        Do While Not rec_cierre_vi.EOF
                            ' Only the first row whose usr passes us_zn1_id for this group is
                            ' used; the GoTo further down leaves the loop after it.
                            If us_zn1_id(rec_cierre_vi.Fields("usr").Value.ToString(), grp_m8) = True Then
                                Try
                                    ' When pasada_cierre returns True, the event number slot of
                                    ' the history record is replaced by a fixed closing-time-past
                                    ' label; otherwise the original event number is stored.
                                    If pasada_cierre(codigo_SIA_CI_NT_m8, num_particion_m8) = True Then
                                        If idioma = "English" Then
                                            hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, "CLOSING TIME PAST", nombre_evento_m8, rec_cierre_vi.Fields("nombre").Value.ToString & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add2_m8, bytes_historico_m8, Nothing})
                                        Else
                                            hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, "CIERRE PASADO DE HORARIO", nombre_evento_m8, rec_cierre_vi.Fields("nombre").Value.ToString & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add2_m8, bytes_historico_m8, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, numero_evento_m8, nombre_evento_m8, rec_cierre_vi.Fields("nombre").Value.ToString & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add2_m8, bytes_historico_m8, Nothing})
                                        Else
                                            hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, numero_evento_m8, nombre_evento_m8, rec_cierre_vi.Fields("nombre").Value.ToString & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add2_m8, bytes_historico_m8, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Err.Clear resets the legacy VB error object; the exception
                                    ' itself is only logged, and execution continues with
                                    ' varios_cierre.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Pasada Cierre  - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
                                End Try
                                Try
                                    varios_cierre(codigo_SIA_CI_NT_m8, num_particion_m8, macro_m8, particion_m8)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Varios Cierre  - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
                                End Try
                                ' Slots 9 and 10 are sent empty and slot 6 carries the matched
                                ' user's name with the group, the same text written to history.
                                Dim gv_cuerpo_sms As String() = {codigo_SIA_CI_NT_m8, macro_m8, particion_m8, numero_evento_m8, nombre_evento_m8, codigo_dispositivo_m8, rec_cierre_vi.Fields("nombre").Value.ToString & " - (" & grp_m8 & ")", num_particion_m8, grp_m8, "", "", ara_adicional_arg2(0), ara_adicional_arg2(1), ara_adicional_arg2(2), Nothing}
                                ' thread_sms_whats is a module-level field, so each call
                                ' overwrites the reference to the previous notification thread;
                                ' the new thread runs without being joined.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(gv_cuerpo_sms)
                                ' Jumping to salte skips the description-based history,
                                ' varios_cierre and notification below, so a matched user produces
                                ' exactly one record and one notification.
                                GoTo salte
                            End If
                            rec_cierre_vi.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  CierreNT - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
            End Try
            ' Reached when no user matched, when the bchc or verifica_evento checks excluded the
            ' search, or when the search block threw. The record uses descripcion_evento instead
            ' of a user name.
            Try
                If pasada_cierre(codigo_SIA_CI_NT_m8, num_particion_m8) = True Then
                    If idioma = "English" Then
                        hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, "CLOSING TIME PAST", nombre_evento_m8, descripcion_evento_m8 & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add2_m8, bytes_historico_m8, Nothing})
                    Else
                        hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, "CIERRE PASADO DE HORARIO", nombre_evento_m8, descripcion_evento_m8 & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add2_m8, bytes_historico_m8, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, numero_evento_m8, nombre_evento_m8, descripcion_evento_m8 & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add2_m8, bytes_historico_m8, Nothing})
                    Else
                        hist_dat_id_m8({codigo_SIA_CI_NT_m8, num_particion_m8, codigo_dispositivo_m8, numero_evento_m8, nombre_evento_m8, descripcion_evento_m8 & " - (" & grp_m8 & ")", macro_m8, particion_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add2_m8, bytes_historico_m8, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
            End Try
            Try
                varios_cierre(codigo_SIA_CI_NT_m8, num_particion_m8, macro_m8, particion_m8)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Varios Cierre 2 - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
            End Try
            ' Same layout as the matched-user array except slot 6, which holds the event
            ' description with the group in parentheses.
            Dim gv_cuerpo_sms2 As String() = {codigo_SIA_CI_NT_m8, macro_m8, particion_m8, numero_evento_m8, nombre_evento_m8, codigo_dispositivo_m8, descripcion_evento_m8 & " - (" & grp_m8 & ")", num_particion_m8, grp_m8, "", "", ara_adicional_arg2(0), ara_adicional_arg2(1), ara_adicional_arg2(2), Nothing}
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(gv_cuerpo_sms2)
' Both paths close the recordset here; the outer Catch below covers failures that happen before
' this point.
salte:
            rec_cierre_vi.Close()
        Catch ex As Exception
            Err.Clear()
            ' State greater than 0 means the recordset is still open; it is closed and released
            ' before the error is logged so no cursor is left on dbs.
            If Not rec_cierre_vi Is Nothing Then
                If rec_cierre_vi.State > 0 Then
                    rec_cierre_vi.Filter = ""
                    rec_cierre_vi.Close()
                End If
                rec_cierre_vi = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - codigo_SIA_CI_NT_m8 -  " & codigo_SIA_CI_NT_m8 & " - " & macro_m8 & " num_part: " & num_particion_m8 & " codigo: " & codigo_dispositivo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_evento_m8)
        End Try
    End Sub
End Module
