' Handles an automatic-test event for one account and partition. It stamps the current local time
' in the autotest table, updating the existing row or inserting a new one. It then writes a
' history entry labelled in the language chosen by idioma and calls elim_tmp with code "ATNR".
' Finally it hands a fixed-order array to verifica_group_sms_mail_notify on a new thread. Each
' stage logs its own errors and swallows them, so one stage failing does not undo earlier stages,
' and shared state lives in dbs, idioma, eventlog_control and thread_sms_whats.
Partial Public Class modulo_eventos

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal; concatenating
    ''' with "" first turns Nothing into an empty string, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Return Replace("" & valor, "'", "''")
    End Function

    ''' <summary>
    ''' The twelve reads below run outside any Try, so an array shorter than twelve elements raises
    ''' an exception to the caller before anything is written.
    ''' </summary>
    Private Sub autotest_CID(ByVal array_test_m2 As Object())


        Dim cuenta_tes As Object = array_test_m2(0)
        Dim num_part_tes As Object = array_test_m2(1)
        Dim co_sub_id_tes As Object = array_test_m2(2)
        Dim dcr_sub_tes As Object = array_test_m2(3)
        Dim descripcion_tes As Object = array_test_m2(4)
        Dim tipo_zona_tes As Object = array_test_m2(5)
        Dim zona_tes As Object = array_test_m2(6)
        Dim particion_test As Object = array_test_m2(7)
        Dim part_des_test As Object = array_test_m2(8)
        Dim fecha_test As Object = array_test_m2(9)
        Dim pc_test As Object = array_test_m2(10)
        Dim alarma_test As Object = array_test_m2(11)
        Dim tmp_registros As New ADODB.Recordset


        ' These phone slots stay empty here and travel unchanged as positions 11 to 13 of the
        ' notification array.
        Dim num_ph(3) As String
        num_ph(0) = ""
        num_ph(1) = ""
        num_ph(2) = ""
        Try
            Try
                tmp_registros = New ADODB.Recordset
                ' The read-only query is used only to test whether a row exists for this account
                ' and partition number, which decides between update and insert.
                tmp_registros.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_tes) &
                                   "' and num_part = '" & texto_sql(num_part_tes) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If tmp_registros.EOF <> True Then
                    Try
                        ' Resets temp1 to '0' and stores time and date as text in HH:mm:ss and
                        ' dd/MM/yyyy form; converting to UTC and back yields the local clock time.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_tes) &
                                           "' and num_part = '" & texto_sql(num_part_tes) & "'")
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID update - " & cuenta_tes & " - " & particion_test & " num_part: " & num_part_tes & " codigo: " & co_sub_id_tes & " particion:" & part_des_test & " descrip: " & zona_tes)
                    End Try
                Else

                    Try
                        dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & texto_sql(cuenta_tes) &
                                           "','" & texto_sql(num_part_tes) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID insert - " & cuenta_tes & " - " & particion_test & " num_part: " & num_part_tes & " codigo: " & co_sub_id_tes & " particion:" & part_des_test & " descrip: " & zona_tes)
                    End Try
                End If
                ' Closes the recordset on the success path, and the Finally below drops the
                ' reference on both paths.
                If Not tmp_registros Is Nothing Then
                    If tmp_registros.State > 0 Then tmp_registros.Close()
                End If
            Catch ex As Exception
                ' A failed lookup is logged and swallowed, so the history, cleanup and
                ' notification steps still run.
                Err.Clear()
                eventlog_control.WriteEntry("error :Module2.2 - autotest_CID select" & ex.Message)
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID select - " & cuenta_tes & " - " & particion_test & " num_part: " & num_part_tes & " codigo: " & co_sub_id_tes & " particion:" & part_des_test & " descrip: " & zona_tes)
                If Not tmp_registros Is Nothing Then
                    If tmp_registros.State > 0 Then tmp_registros.Close()
                End If
            Finally
                tmp_registros = Nothing
            End Try

            Try
                ' Only the exact string "English" selects the English operator label; any other
                ' value gets the Spanish one.
                If idioma = "English" Then
                    ' Positions follow hist_dat_id's order: time at 8, date at 9, operator label
                    ' at 10, PC at 11, alarm at 12 and Nothing last; Object values are converted
                    ' to String on assignment.
                    Call hist_dat_id(New String() {cuenta_tes, num_part_tes, co_sub_id_tes, descripcion_tes, tipo_zona_tes, zona_tes, particion_test,
                                                        part_des_test, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System",
                                                        pc_test, alarma_test, Nothing})
                Else
                    Call hist_dat_id(New String() {cuenta_tes, num_part_tes, co_sub_id_tes, descripcion_tes, tipo_zona_tes, zona_tes, particion_test,
                                                        part_des_test, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema",
                                                        pc_test, alarma_test, Nothing})

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AutoTest CID - Histdat - Cierre_CID")
            End Try


            ' Unlike the earlier stages this call has no Try of its own, so a failure jumps to the
            ' outer Catch and the notification thread is never started.
            Call elim_tmp(cuenta_tes, num_part_tes, particion_test, part_des_test, "ATNR", "", "")

            ' The order differs from the input array: partition moves to slot 1 and partition
            ' number to slot 7, while slots 9 and 10 are sent as empty strings.
            Dim vector_wht_snms_ml_fx(14) As String
            vector_wht_snms_ml_fx(0) = cuenta_tes
            vector_wht_snms_ml_fx(1) = particion_test
            vector_wht_snms_ml_fx(2) = part_des_test
            vector_wht_snms_ml_fx(3) = descripcion_tes
            vector_wht_snms_ml_fx(4) = tipo_zona_tes
            vector_wht_snms_ml_fx(5) = co_sub_id_tes
            vector_wht_snms_ml_fx(6) = zona_tes
            vector_wht_snms_ml_fx(7) = num_part_tes
            vector_wht_snms_ml_fx(8) = dcr_sub_tes
            vector_wht_snms_ml_fx(9) = ""
            vector_wht_snms_ml_fx(10) = ""
            vector_wht_snms_ml_fx(11) = num_ph(0)
            vector_wht_snms_ml_fx(12) = num_ph(1)
            vector_wht_snms_ml_fx(13) = num_ph(2)

            ' The thread is started and never joined, so this method returns while notification
            ' continues; each call overwrites thread_sms_whats, which then refers only to the
            ' latest thread.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(vector_wht_snms_ml_fx)
        Catch ex As Exception
            ' Any error escaping the inner stages ends here, is written to the event log and error
            ' log, and is not rethrown.
            Err.Clear()
            If Not tmp_registros Is Nothing Then
                If tmp_registros.State > 0 Then tmp_registros.Close()
                tmp_registros = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.2 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID - " & cuenta_tes & " - " & particion_test & " num_part: " & num_part_tes & " codigo: " & co_sub_id_tes & " particion:" & part_des_test & " descrip: " & zona_tes)
        End Try

    End Sub

End Class
