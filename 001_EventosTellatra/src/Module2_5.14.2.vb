' Records an automatic-test event for one account and partition, then hands it on for
' notification. autotest_CID looks up the autotest row for the account and partition, updates or
' inserts it with the current local time, and writes a history entry labelled in the language set
' by idioma. It then calls elim_tmp with code "ATNR" and starts verifica_group_sms_mail_notify on
' a new thread. comando_autotest builds every autotest command on the shared dbs connection,
' binding the account and the partition to the two ? placeholders.
Imports ADODB
Imports System.Security.Cryptography
Imports System.Threading
Imports System.IO.Ports

Partial Module Module2_5
    ''' <summary>
    ''' Input positions do not follow the field order used later: trama_rec is at index 3, usuario
    ''' at 7, and particion, zona, emp_id and grupo are at 8 to 11.
    ''' </summary>
    Private Sub autotest_CID(ByVal array_test_m5 As Object())
        Dim cuenta_mst As Object
        Dim num_part As Object
        Dim codigo As Object
        Dim tipo_center As Object
        Dim coman_central As Object
        Dim descrip_cid As Object
        Dim zona As Object
        Dim trama_rec As Object
        Dim particion As Object
        Dim emp_id As Object
        Dim grupo As Object
        Dim usuario As Object

        cuenta_mst = array_test_m5(0)
        num_part = array_test_m5(1)
        codigo = array_test_m5(2)
        trama_rec = array_test_m5(3)
        tipo_center = array_test_m5(4)
        coman_central = array_test_m5(5)
        descrip_cid = array_test_m5(6)
        usuario = array_test_m5(7)
        particion = array_test_m5(8)
        zona = array_test_m5(9)
        emp_id = array_test_m5(10)
        grupo = array_test_m5(11)

        Dim rs As New ADODB.Recordset
        ' The array has four slots (0 to 3). Only 0 to 2 are used, and they stay empty here, so
        ' arr_resp(11) to arr_resp(13) are always "".
        Dim arr_group(3) As String
        arr_group(0) = ""
        arr_group(1) = ""
        arr_group(2) = ""
        Try

            ' The read-only query is used only to test whether a row exists, which decides between
            ' update and insert.
            rs.Open(comando_autotest("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If Not rs.EOF Then
                Try

                    ' The time and date are concatenated into the SQL as local-time text. Each
                    ' update resets temp1 to '0'.
                    comando_autotest("update autotest set temp1 = '0', hor_ini = '" + Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") + "', fecha = '" + Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") + "' where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part).Execute()
                Catch ex As Exception
                    ' A failed update or insert is logged, and processing still goes on to the
                    ' history and notification steps.
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.5 - autotest_CID update" + ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID update - " & cuenta_mst & " - " & usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_cid)
                End Try
            Else
                Try

                    ' The two ? placeholders come last so they match the order comando_autotest
                    ' appends its parameters: cuenta_mst first, then num_part.
                    comando_autotest("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" + Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") + "','" + Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") + "',?,?)", cuenta_mst, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.5 - autotest_CID update" + ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID insert - " & cuenta_mst & " - " & usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_cid)
                End Try
            End If

            ' The recordset is closed here on the normal path. The outer Catch closes it only if
            ' it is still open.
            rs.Close()
            Try

                ' Only the exact value "English" picks the English dispatcher label; any other
                ' value uses the Spanish one. The last element of the history array is always
                ' Nothing.
                If idioma = "English" Then
                    hist_dat_id({cuenta_mst, num_part, codigo, tipo_center, coman_central, descrip_cid, usuario, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", emp_id, grupo, Nothing})
                Else
                    hist_dat_id({cuenta_mst, num_part, codigo, tipo_center, coman_central, descrip_cid, usuario, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", emp_id, grupo, Nothing})
                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            elim_tmp(cuenta_mst, num_part, usuario, particion, "ATNR", "", "")

            ' Declaring the upper bound 14 gives 15 slots. Slot 14 is never set, and slots 9 and
            ' 10 are empty strings.
            Dim arr_resp(14) As String
            arr_resp(0) = cuenta_mst
            arr_resp(1) = usuario
            arr_resp(2) = particion
            arr_resp(3) = tipo_center
            arr_resp(4) = coman_central
            arr_resp(5) = codigo
            arr_resp(6) = descrip_cid
            arr_resp(7) = num_part
            arr_resp(8) = trama_rec
            arr_resp(9) = ""
            arr_resp(10) = ""
            arr_resp(11) = arr_group(0)
            arr_resp(12) = arr_group(1)
            arr_resp(13) = arr_group(2)

            ' The thread is stored in a shared field, so each call replaces the previous
            ' reference. The method returns without waiting for the notification.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(arr_resp)
        Catch ex As Exception
            ' This catches failures in opening the query, in elim_tmp or in starting the thread.
            ' The recordset state is checked so it is closed only when still open.
            Err.Clear()
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            eventlog_control.WriteEntry("error :Module2.5 - autotest_CID " + ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest_CID - " & cuenta_mst & " - " & usuario & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip_cid)
        End Try


    End Sub

    Private Function comando_autotest(ByVal sql As String, ByVal cuenta_mst As Object, ByVal num_part As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In {cuenta_mst, num_part}
            Dim texto As String = "" & valor
            ' Each value becomes text ("" & Nothing gives ""). The size has a minimum of 1: "1234"
            ' gets size 4, and an empty value gets size 1. The parameters are unnamed and bound by
            ' position.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

End Module
