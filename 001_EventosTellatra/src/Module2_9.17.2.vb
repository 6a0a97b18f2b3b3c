' Handles a closing event for an account partition. It unpacks a positional Object array and reads
' the partition's rows from usuarios. If a row matches, it writes a history entry labelled with
' that user, runs varios_cierre and starts a notification thread, then jumps to the cleanup label.
' Otherwise, or if that attempt throws before the jump, it does the same three steps with the zone
' value as the label. Each step has its own Try and logs through errors_log, so one failing step
' does not stop the next.
Partial Module Module2_9
    ''' <summary>
    ''' The array needs at least 14 items (indexes 0-13) in the order unpacked below; the unpacking
    ''' runs before any Try, so a shorter array throws straight to the caller.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m9 As Object())
        Dim cuenta_mst_NT_m9 = array_cierre_NT_m9(0)
        Dim num_part_NT_m9 = array_cierre_NT_m9(1)
        Dim cod_SIA_NT_m9 = array_cierre_NT_m9(2)
        Dim usr_NT_m9 = array_cierre_NT_m9(3)
        Dim codigo_SIA_CI_NT_m9 = array_cierre_NT_m9(4)
        Dim descrip_id_NT_m9 = array_cierre_NT_m9(5)
        Dim zona_NT_m9 = array_cierre_NT_m9(6)
        Dim descrip_zon_NT_m9 = array_cierre_NT_m9(7)
        Dim nombre_usr = array_cierre_NT_m9(8)
        Dim nombre_usr_1 = array_cierre_NT_m9(9)
        Dim reporte_usr = array_cierre_NT_m9(10)
        Dim evento_hist = array_cierre_NT_m9(11)
        Dim fecha_horaNT_m9 = array_cierre_NT_m9(12)
        Dim usr_mon_m9 = array_cierre_NT_m9(13)
        Dim rs_max_ee_NT_m9 As ADODB.Recordset
        rs_max_ee_NT_m9 = New ADODB.Recordset
        ' The upper bound 3 gives four slots, but only 0-2 are set; they reach notification slots
        ' 11-13 as empty strings because nothing here fills them.
        Dim usuarios(3) As String
        usuarios(0) = ""
        usuarios(1) = ""
        usuarios(2) = ""
        Try
            ' Falls back to the monitoring user from index 13 when usr_NT_m9 has no numeric value
            ' (Val gives 0 for "" or "abc"). For example, usr "" and usr_mon 7 makes usr 7. Both
            ' sides of And are always evaluated.
            If Val(usr_NT_m9) = 0 And usr_mon_m9 > 0 Then
                usr_NT_m9 = usr_mon_m9
            End If
            Dim cuenta_mst_param As String = Convert.ToString(cuenta_mst_NT_m9)
            Dim num_part_param As String = Convert.ToString(num_part_NT_m9)
            Dim cmd_usuarios As New ADODB.Command
            cmd_usuarios.ActiveConnection = dbs
            ' The two placeholders are bound by position, in the order the parameters are appended
            ' below.
            cmd_usuarios.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Math.Max keeps the declared size at least 1, so an empty account still yields a
            ' parameter of size 1, while "A12" gives size 3.
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_mst_param)), cuenta_mst_param))
            cmd_usuarios.Parameters.Append(cmd_usuarios.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_param)), num_part_param))
            rs_max_ee_NT_m9.Open(cmd_usuarios, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' User matching runs only when the time value has fewer than 3 characters (empty
                ' or Nothing gives 0). Longer values skip straight to the fallback block after
                ' this Try.
                If Len(fecha_horaNT_m9) < 3 Then
                    If verifica_evento(cod_SIA_NT_m9, codigo_SIA_CI_NT_m9) Then
                        Do While Not rs_max_ee_NT_m9.EOF
                            ' CInt throws on a non-numeric usr field. The catch below logs it, and
                            ' control then reaches the fallback block.
                            If us_zn1_id(CInt(rs_max_ee_NT_m9.Fields("usr").Value.ToString), usr_NT_m9) Then
                                Try
                                    ' When pasada_cierre is true, the fixed closing-time text
                                    ' takes the fourth argument in place of codigo_SIA_CI_NT_m9;
                                    ' every other argument is the same. The user label is the
                                    ' row's nombre plus usr, e.g. "Ana - (7)".
                                    If pasada_cierre(cuenta_mst_NT_m9, num_part_NT_m9) Then
                                        ' Only the exact value "English" picks the English texts;
                                        ' any other idioma gets the Spanish ones.
                                        If idioma = "English" Then
                                            ' Time and date come from the local clock, formatted
                                            ' HH:mm:ss and dd/MM/yyyy.
                                            hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, "CLOSING TIME PAST", descrip_id_NT_m9, rs_max_ee_NT_m9.Fields("nombre").Value.ToString & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", reporte_usr, evento_hist, Nothing)
                                        Else
                                            hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, "CIERRE PASADO DE HORARIO", descrip_id_NT_m9, rs_max_ee_NT_m9.Fields("nombre").Value.ToString & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", reporte_usr, evento_hist, Nothing)
                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, codigo_SIA_CI_NT_m9, descrip_id_NT_m9, rs_max_ee_NT_m9.Fields("nombre").Value.ToString & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", reporte_usr, evento_hist, Nothing)
                                        Else
                                            hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, codigo_SIA_CI_NT_m9, descrip_id_NT_m9, rs_max_ee_NT_m9.Fields("nombre").Value.ToString & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", reporte_usr, evento_hist, Nothing)
                                        End If

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Pasada Cierre  - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
                                End Try
                                ' A separate Try lets varios_cierre still run when the history
                                ' write above failed.
                                Try
                                    varios_cierre(cuenta_mst_NT_m9, num_part_NT_m9, descrip_zon_NT_m9, nombre_usr)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Varios Cierre  - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
                                End Try
                                ' The array has 15 slots (0-14). Slot 14 stays Nothing and slots 9
                                ' and 10 are empty strings.
                                Dim array_thd_mail(14) As String
                                array_thd_mail(0) = cuenta_mst_NT_m9
                                array_thd_mail(1) = descrip_zon_NT_m9
                                array_thd_mail(2) = nombre_usr
                                array_thd_mail(3) = codigo_SIA_CI_NT_m9
                                array_thd_mail(4) = descrip_id_NT_m9
                                array_thd_mail(5) = cod_SIA_NT_m9
                                array_thd_mail(6) = rs_max_ee_NT_m9.Fields("nombre").Value.ToString & " - (" & usr_NT_m9 & ")"
                                array_thd_mail(7) = num_part_NT_m9
                                array_thd_mail(8) = usr_NT_m9
                                array_thd_mail(9) = ""
                                array_thd_mail(10) = ""
                                array_thd_mail(11) = usuarios(0)
                                array_thd_mail(12) = usuarios(1)
                                array_thd_mail(13) = usuarios(2)
                                ' thread_sms_whats is a shared field, replaced on every call.
                                ' Start passes the array as the single Object argument, so the
                                ' target must accept one Object parameter. The thread is not
                                ' joined, so this method does not wait for notifications.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_thd_mail)
                                ' Only the first matching row is handled. The jump skips the
                                ' fallback block, so the event is not recorded and notified twice.
                                GoTo cerrar_rs_NT_m9
                            End If
                            ' Non-matching rows advance. Reaching EOF without a match leaves the
                            ' loop and falls into the fallback block.
                            rs_max_ee_NT_m9.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  CierreNT - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
            End Try
            ' The fallback is reached when no row matched, the time gate or verifica_evento
            ' failed, or the matching path threw before its jump. It uses zona_NT_m9 as the user
            ' label instead of a row's name.
            Try
                If pasada_cierre(cuenta_mst_NT_m9, num_part_NT_m9) Then
                    If idioma = "English" Then
                        hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, "CLOSING TIME PAST", descrip_id_NT_m9, zona_NT_m9 & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", reporte_usr, evento_hist, Nothing)
                    Else
                        hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, "CIERRE PASADO DE HORARIO", descrip_id_NT_m9, zona_NT_m9 & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", reporte_usr, evento_hist, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, codigo_SIA_CI_NT_m9, descrip_id_NT_m9, zona_NT_m9 & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", reporte_usr, evento_hist, Nothing)
                    Else
                        hist_dat_id(cuenta_mst_NT_m9, num_part_NT_m9, cod_SIA_NT_m9, codigo_SIA_CI_NT_m9, descrip_id_NT_m9, zona_NT_m9 & " - (" & usr_NT_m9 & ")", descrip_zon_NT_m9, nombre_usr, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", reporte_usr, evento_hist, Nothing)
                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
            End Try
            ' Runs even if the history write above failed, mirroring the matching path.
            Try
                varios_cierre(cuenta_mst_NT_m9, num_part_NT_m9, descrip_zon_NT_m9, nombre_usr)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Varios Cierre 2 - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
            End Try
            ' Same slot layout as the matching path's notification array, except slot 6 is built
            ' from zona_NT_m9.
            Dim array_thd_mail_1(14) As String
            array_thd_mail_1(0) = cuenta_mst_NT_m9
            array_thd_mail_1(1) = descrip_zon_NT_m9
            array_thd_mail_1(2) = nombre_usr
            array_thd_mail_1(3) = codigo_SIA_CI_NT_m9
            array_thd_mail_1(4) = descrip_id_NT_m9
            array_thd_mail_1(5) = cod_SIA_NT_m9
            array_thd_mail_1(6) = zona_NT_m9 & " - (" & usr_NT_m9 & ")"
            array_thd_mail_1(7) = num_part_NT_m9
            array_thd_mail_1(8) = usr_NT_m9
            array_thd_mail_1(9) = ""
            array_thd_mail_1(10) = ""
            array_thd_mail_1(11) = usuarios(0)
            array_thd_mail_1(12) = usuarios(1)
            array_thd_mail_1(13) = usuarios(2)
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_thd_mail_1)
' Both paths meet here. The successful path closes the recordset at this point.
cerrar_rs_NT_m9:
            rs_max_ee_NT_m9.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when something outside the inner Trys throws, such as Open on the command. A
            ' State above 0 means the recordset is open, so its Filter is reset and it is closed.
            ' The reference is released either way.
            If rs_max_ee_NT_m9 IsNot Nothing Then
                If rs_max_ee_NT_m9.State > 0 Then
                    rs_max_ee_NT_m9.Filter = ""
                    rs_max_ee_NT_m9.Close()
                End If
                rs_max_ee_NT_m9 = Nothing
            End If
            ' The log text carries account, zone, partition and codes, so a failed close event can
            ' be traced.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - codigo_SIA_CI_NT_m9 -  " & cuenta_mst_NT_m9 & " - " & descrip_zon_NT_m9 & " num_part: " & num_part_NT_m9 & " codigo: " & cod_SIA_NT_m9 & " particion:" & nombre_usr & " descrip: " & zona_NT_m9)
        End Try
    End Sub
End Module
