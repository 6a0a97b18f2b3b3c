' Records an automatic test signal for one account and partition, then files it in history and
' starts notifications. The autotest row keyed by cuenta_mst and num_part is upserted: temp1 goes
' back to '0' and the current local time and date are stored. Next, hist_dat_id writes a history
' entry and elim_tmp runs with the code "ATNR". Last, a background thread gets the event fields
' through verifica_group_sms_mail_notify.
Imports System.Threading
Partial Module Module2_4

    ''' <summary>
    ''' Expects an array of at least twelve elements, read by fixed position from 0 to 11; a shorter
    ''' array throws, and the outer Catch handles it.
    ''' </summary>
    Private Sub autotest_CID(array_test_m4 As Object())
        Dim cod_prev = array_test_m4(0)
        Dim num_part = array_test_m4(1)
        Dim codigo = array_test_m4(2)
        Dim tipo_reporte = array_test_m4(3)
        Dim canal = array_test_m4(4)
        Dim evento = array_test_m4(5)
        Dim descrip_evento = array_test_m4(6)
        Dim zona = array_test_m4(7)
        Dim particion = array_test_m4(8)
        Dim master = array_test_m4(9)
        Dim add = array_test_m4(10)
        Dim rec_t = array_test_m4(11)
        Dim rs As New ADODB.Recordset
        ' Declared with bounds 0 to 3, so it has four slots; only the first three are set, and
        ' they fill notification slots 11 to 13 as empty strings.
        Dim elemento(3) As String
        elemento(0) = ""
        elemento(1) = ""
        elemento(2) = ""

        Try
            ' Doubling each single quote lets a value sit inside the quoted SQL literal; appending
            ' "" turns a Nothing value into an empty string first.
            rs.Open("select * from autotest where cuenta_mst = '" & Replace(cod_prev & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' No matching row means this pair has not been seen, so it is inserted; otherwise the
            ' existing row is updated.
            If rs.EOF Then
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Replace(cod_prev & "", "'", "''") & "','" & Replace(num_part & "", "'", "''") & "')")
                Catch ex As Exception
                    ' An insert failure is logged, but history and notification still run
                    ' afterwards.
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.4 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID insert - " & cod_prev & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_evento)
                End Try

            Else
                Try
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cod_prev & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.4 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID update - " & cod_prev & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_evento)
                End Try

            End If
            ' Closed before the later steps so that the outer Catch only finds it open if Open or
            ' the branch above threw.
            rs.Close()

            Try
                ' The language setting chooses only the label for the dispatcher field; the other
                ' thirteen values are the same, and the last one is Nothing.
                If idioma = "English" Then
                    hist_dat_id(New String() {CStr(cod_prev), CStr(num_part), CStr(codigo), CStr(canal), CStr(evento), CStr(descrip_evento), CStr(zona), CStr(particion),
                                                  Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", CStr(add), CStr(rec_t), Nothing})
                Else
                    hist_dat_id(New String() {CStr(cod_prev), CStr(num_part), CStr(codigo), CStr(canal), CStr(evento), CStr(descrip_evento), CStr(zona), CStr(particion),
                                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", CStr(add), CStr(rec_t), Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - AutoTest CID - Histdat - Cierre_CID")
            End Try


            ' Runs even when the history write above failed, because that failure is caught
            ' locally.
            elim_tmp(cod_prev, num_part, zona, particion, "ATNR", "", "")

            ' Fifteen slots from 0 to 14; slots 9 and 10 are empty and slot 14 stays Nothing.
            Dim sms_array(14) As String
            sms_array(0) = cod_prev
            sms_array(1) = zona
            sms_array(2) = particion
            sms_array(3) = canal
            sms_array(4) = evento
            sms_array(5) = codigo
            sms_array(6) = descrip_evento
            sms_array(7) = num_part
            sms_array(8) = tipo_reporte
            sms_array(9) = ""
            sms_array(10) = ""
            sms_array(11) = elemento(0)
            sms_array(12) = elemento(1)
            sms_array(13) = elemento(2)
            ' The shared field is overwritten on every call, and this method returns without
            ' waiting for the notification thread.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(sms_array)

        Catch ex As Exception
            Err.Clear()
            If rs IsNot Nothing Then
                ' A State above zero means the recordset is still open, so it is closed before the
                ' error is logged.
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.4 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - autotest_CID - " & cod_prev & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_evento)
        End Try
    End Sub
End Module
