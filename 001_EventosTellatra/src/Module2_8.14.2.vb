' Records an autotest report for one account and partition. It stamps the matching autotest row
' with temp1 '0' and the current local time and date, inserting the row when none exists. It then
' writes a history entry through hist_dat_id_m8, calls elim_tmp with "ATNR", and starts a thread
' running verifica_group_sms_mail_notify. Failed table or history writes are logged and the later
' steps still run.
Imports ADODB
Partial Module Module2_8

    ''' <summary>
    ''' Needs at least 12 elements in this order: account, partition number, code, document number,
    ''' time, date, event, central id, partition, name, ive, hora_fecha_id.
    ''' </summary>
    Private Sub autotest_CID(array_test_m8 As Object())

        Dim cuenta_mst As Object
        Dim num_part As Object
        Dim codigo As Object
        Dim evento As Object
        Dim hora As Object
        Dim fecha As Object
        Dim ive As Object
        Dim hora_fecha_id As Object
        Dim id_central As Object
        Dim particion As Object
        Dim nombre_sr As Object
        Dim num_doc As Object


        cuenta_mst = array_test_m8(0)
        num_part = array_test_m8(1)
        codigo = array_test_m8(2)
        num_doc = array_test_m8(3)
        hora = array_test_m8(4)
        fecha = array_test_m8(5)
        evento = array_test_m8(6)
        id_central = array_test_m8(7)
        particion = array_test_m8(8)
        nombre_sr = array_test_m8(9)
        ive = array_test_m8(10)
        hora_fecha_id = array_test_m8(11)

        ' Joining with "" turns Nothing into an empty string, and doubling single quotes keeps the
        ' value inside its SQL literal, so O'Brien becomes O''Brien.
        Dim cuenta_sql As String = CStr("" & cuenta_mst).Replace("'", "''")
        Dim part_sql As String = CStr("" & num_part).Replace("'", "''")

        Dim rs8 As New ADODB.Recordset
        ' These notification text slots are never filled here and reach the notifier thread empty.
        Dim datos_sms As String() = {"", "", "", Nothing}

        Try
            ' The read-only recordset only tells whether a row exists, which picks update or
            ' insert.
            rs8.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs8.EOF = False Then
                Try
                    ' Now.ToUniversalTime.ToLocalTime gives local time again; 3:15 in the
                    ' afternoon is stored as 15:15:00, and the date as dd/MM/yyyy.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & part_sql & "'")
                Catch errk As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.8 - autotest_CID update" & errk.Message)
                    errors_log(errk.Message, "Servicio Eventos - Module2.8 - autotest_CID update - " & cuenta_mst & " - " & id_central & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & evento)
                End Try

            Else
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & cuenta_sql & "','" & part_sql & "')")
                Catch errk As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.8 - autotest_CID update" & errk.Message)
                    errors_log(errk.Message, "Servicio Eventos - Module2.8 - autotest_CID insert - " & cuenta_mst & " - " & id_central & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & evento)
                End Try
            End If

            rs8.Close()

            Try
                ' The history operator label is English only when idioma is exactly "English",
                ' Spanish otherwise.
                If idioma = "English" Then

                    hist_dat_id_m8({cuenta_mst, num_part, codigo, hora, fecha, evento, id_central, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", ive, hora_fecha_id, Nothing})

                Else
                    hist_dat_id_m8({cuenta_mst, num_part, codigo, hora, fecha, evento, id_central, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", ive, hora_fecha_id, Nothing})

                End If

            Catch errork As Exception
                Err.Clear()
                errors_log(errork.Message, "Servicio Eventos - Module2.8 - AutoTest CID - Histdat - Cierre_CID")
            End Try

            ' Runs whatever the outcome of the history write.
            elim_tmp(cuenta_mst, num_part, id_central, particion, "ATNR", "", "")

            Dim datos_sms_whats As String() = {cuenta_mst, id_central, particion, hora, fecha, codigo, evento, num_part, num_doc, "", "", datos_sms(0), datos_sms(1), datos_sms(2), Nothing}
            ' thread_sms_whats is a shared field, so each call replaces the previous thread
            ' reference without waiting for it.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(datos_sms_whats)


        Catch errk As Exception
            Err.Clear()
            If rs8 IsNot Nothing Then
                ' A State above zero means the recordset is still open, as when the failure came
                ' before the Close above.
                If rs8.State > 0 Then rs8.Close()
                rs8 = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.8 - autotest_CID " & errk.Message)
            errors_log(errk.Message, "Servicio Eventos - Module2.8 - autotest_CID - " & cuenta_mst & " - " & id_central & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & evento)
        End Try
    End Sub

End Module
