Partial Module Module2_8

    Friend Sub autotest_CID(ByVal array_test_m8 As Object())
        ' The twelve reads happen before the Try, so an array shorter than twelve elements throws
        ' to the caller instead of being logged here.
        Dim cuenta_mst = array_test_m8(0)
        Dim num_part = array_test_m8(1)
        Dim codigo = array_test_m8(2)
        Dim cuenta_rf = array_test_m8(3)
        Dim num_part_rf = array_test_m8(4)
        Dim zona = array_test_m8(5)
        Dim descrip = array_test_m8(6)
        Dim particion = array_test_m8(7)
        Dim abonado = array_test_m8(8)
        Dim nombre = array_test_m8(9)
        Dim prioridad = array_test_m8(10)
        Dim direccion = array_test_m8(11)
        Dim rs_grupo_msj As New ADODB.Recordset
        ' Four slots, but only the first three are set to empty strings; they are copied unchanged
        ' into slots 11 to 13 of the notification payload.
        Dim mensaje(3) As String
        mensaje(0) = ""
        mensaje(1) = ""
        mensaje(2) = ""
        Try
            ' Looks up the existing self-test row for this account and partition number.
            ' Concatenating with "" turns Nothing into an empty string, and doubling single quotes
            ' keeps each value inside its SQL literal.
            rs_grupo_msj.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_grupo_msj.EOF = False Then
                Try
                    ' Existing row: reset temp1 to '0' and stamp the local time and date. For
                    ' example, 2:05:09 pm is written as "14:05:09" and the date as day/month/year.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.8 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - autotest_CID update - " & cuenta_mst & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & abonado & " descrip: " & descrip)
                End Try
            Else
                Try
                    ' First self-test for this pair: inserts a row with the same temp1, time and
                    ' date values the update would write, so later self-tests take the update
                    ' branch.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Replace(cuenta_mst & "", "'", "''") & "','" & Replace(num_part & "", "'", "''") & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.8 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - autotest_CID insert - " & cuenta_mst & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & abonado & " descrip: " & descrip)
                End Try
            End If
            ' Closed before the history and notification work. The outer Catch closes it only if
            ' it is still open (State > 0).
            rs_grupo_msj.Close()
            Try
                ' Only the operator label written to history depends on the language; every other
                ' argument is the same.
                If idioma = "English" Then
                    hist_dat_id_m8(cuenta_mst, num_part, codigo, num_part_rf, zona, descrip, particion, abonado, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", prioridad, direccion, Nothing)
                Else
                    hist_dat_id_m8(cuenta_mst, num_part, codigo, num_part_rf, zona, descrip, particion, abonado, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", prioridad, direccion, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs even when the database write or the history call failed, because those failures
            ' are caught locally. It clears pending "ATNR" entries for this account, partition and
            ' subscriber.
            elim_tmp(cuenta_mst, num_part, particion, abonado, "ATNR", "", "")
            ' Fifteen slots: 0 to 13 are filled in this fixed order, slots 9 and 10 hold empty
            ' strings, and slot 14 stays Nothing.
            Dim mensaje_id_m8(14) As String
            mensaje_id_m8(0) = cuenta_mst
            mensaje_id_m8(1) = particion
            mensaje_id_m8(2) = abonado
            mensaje_id_m8(3) = num_part_rf
            mensaje_id_m8(4) = zona
            mensaje_id_m8(5) = codigo
            mensaje_id_m8(6) = descrip
            mensaje_id_m8(7) = num_part
            mensaje_id_m8(8) = cuenta_rf
            mensaje_id_m8(9) = ""
            mensaje_id_m8(10) = ""
            mensaje_id_m8(11) = mensaje(0)
            mensaje_id_m8(12) = mensaje(1)
            mensaje_id_m8(13) = mensaje(2)
            ' Notification runs on its own thread, so this method returns without waiting. The
            ' array goes in as the thread's start argument and arrives as an Object.
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(mensaje_id_m8)
        Catch ex As Exception
            Err.Clear()
            ' The recordset is still open only if the failure came after Open and before the Close
            ' above.
            If Not rs_grupo_msj Is Nothing Then
                If rs_grupo_msj.State > 0 Then
                    rs_grupo_msj.Close()
                End If
                rs_grupo_msj = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.8 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - autotest_CID - " & cuenta_mst & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & abonado & " descrip: " & descrip)
        End Try
    End Sub

End Module
