Imports System.Threading
Partial Module Module2_4

    ''' <summary>
    ''' Expects at least twelve elements in a fixed order: account, partition number, code, MAC,
    ''' event state, language, description, user name, partition, client id, group and subgroup.
    ''' These reads sit outside the Try, so a shorter array throws to the caller.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m4 As Object())
        Dim cuenta_mst = array_test_m4(0)
        Dim num_part = array_test_m4(1)
        Dim codigo = array_test_m4(2)
        Dim mac = array_test_m4(3)
        Dim estado_evento = array_test_m4(4)
        Dim lenguaje = array_test_m4(5)
        Dim descrip = array_test_m4(6)
        Dim nombre_usuario = array_test_m4(7)
        Dim particion = array_test_m4(8)
        Dim id_cliente = array_test_m4(9)
        Dim grupo = array_test_m4(10)
        Dim subgrupo = array_test_m4(11)
        Dim rs_atpanel As New ADODB.Recordset

        ' The three WhatsApp description slots stay empty strings here and are copied unchanged
        ' into slots 11 to 13 of the notification array.
        Dim descrip_Whatshapp_array(3) As String
        descrip_Whatshapp_array(0) = ""
        descrip_Whatshapp_array(1) = ""
        descrip_Whatshapp_array(2) = ""

        Try
            ' Apostrophes are doubled so the values stay inside the SQL quotes, for example O'Neil
            ' becomes O''Neil. The recordset is used only to test whether a row already exists for
            ' this account and partition pair.
            rs_atpanel.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_atpanel.EOF Then
                Try
                    ' When a row exists, temp1 is reset to '0', hor_ini gets the current time as
                    ' HH:mm:ss and fecha gets the current date as dd/MM/yyyy.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'")
                Catch ex As Exception
                    ' A failed update is logged and swallowed, so the history entry, the
                    ' pending-item removal and the notices still run.
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.4 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID update - " & cuenta_mst & " - " & nombre_usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
            Else
                Try
                    ' When no row exists, one is inserted with the same values, so later tests for
                    ' this pair take the update path.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Replace(cuenta_mst & "", "'", "''") & "','" & Replace(num_part & "", "'", "''") & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.4 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID insert - " & cuenta_mst & " - " & nombre_usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
            End If
            ' Closed here on the normal path. If an earlier step throws, the outer handler closes
            ' it instead while its State is still open.
            rs_atpanel.Close()
            Try
                ' idioma picks the label written as the dispatcher in history: English or Spanish.
                ' The element order must match what hist_dat_id reads, and the last element is
                ' Nothing.
                If idioma = "English" Then
                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, estado_evento, lenguaje, descrip, nombre_usuario, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", grupo, subgrupo, Nothing})
                Else
                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, estado_evento, lenguaje, descrip, nombre_usuario, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", grupo, subgrupo, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Clears the pending "ATNR" item for this account and partition. It runs even when the
            ' history write failed, because that failure is caught above.
            elim_tmp(cuenta_mst, num_part, nombre_usuario, particion, "ATNR", "", "")

            ' verifica_group_sms_mail_notify reads this array by position. Slots 9 and 10 are
            ' empty strings and slot 14 is left as Nothing.
            Dim array_group_mail_sms(14) As String
            array_group_mail_sms(0) = cuenta_mst
            array_group_mail_sms(1) = nombre_usuario
            array_group_mail_sms(2) = particion
            array_group_mail_sms(3) = estado_evento
            array_group_mail_sms(4) = lenguaje
            array_group_mail_sms(5) = codigo
            array_group_mail_sms(6) = descrip
            array_group_mail_sms(7) = num_part
            array_group_mail_sms(8) = mac
            array_group_mail_sms(9) = ""
            array_group_mail_sms(10) = ""
            array_group_mail_sms(11) = descrip_Whatshapp_array(0)
            array_group_mail_sms(12) = descrip_Whatshapp_array(1)
            array_group_mail_sms(13) = descrip_Whatshapp_array(2)

            ' The notices go out on a separate thread, so this method returns without waiting for
            ' SMS, WhatsApp or e-mail delivery. The array is passed in as the thread's start
            ' parameter.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_group_mail_sms)
        Catch ex As Exception
            Err.Clear()
            ' The recordset can still be open if Open succeeded and a later step threw. A State
            ' above 0 means it is not closed.
            If Not rs_atpanel Is Nothing Then
                If rs_atpanel.State > 0 Then
                    rs_atpanel.Close()
                End If
                rs_atpanel = Nothing
            End If
            ' Failures are only logged, with the account and event details. Nothing is rethrown,
            ' so the caller is never told that the test handling failed.
            eventlog_control.WriteEntry("error :Module2.4 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID - " & cuenta_mst & " - " & nombre_usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Sub


End Module
