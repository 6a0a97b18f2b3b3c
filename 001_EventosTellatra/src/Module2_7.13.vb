Imports ADODB
Imports System.Threading


Partial Module Module2_7


    ''' <summary>
    ''' Expects at least 12 elements in array_test_m7, in the order read below; a shorter array
    ''' throws while they are read, outside the Try, so that exception reaches the caller instead of
    ''' being logged here.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m7 As Object())
        Dim cuenta_mst As Object = array_test_m7(0)
        Dim num_part As Object = array_test_m7(1)
        Dim codigo As Object = array_test_m7(2)
        Dim evento As Object = array_test_m7(3)
        Dim extra1 As Object = array_test_m7(4)
        Dim extra2 As Object = array_test_m7(5)
        Dim descrip As Object = array_test_m7(6)
        Dim zona As Object = array_test_m7(7)
        Dim particion As Object = array_test_m7(8)
        Dim tecnico As Object = array_test_m7(9)
        Dim suc_desc As Object = array_test_m7(10)
        Dim cta_suc As Object = array_test_m7(11)

        Dim rst_auto As New ADODB.Recordset
        ' Declared with four slots but only the first three are set, and they stay empty; they
        ' fill elements 11 to 13 of the notice array.
        Dim num_id_prim(3) As String
        num_id_prim(0) = ""
        num_id_prim(1) = ""
        num_id_prim(2) = ""

        Try
            Dim cmd_auto As New ADODB.Command
            cmd_auto.ActiveConnection = dbs
            ' Whether a row already exists for this account and partition decides below between
            ' updating it and inserting one.
            cmd_auto.CommandText = "select * from autotest where cuenta_mst = ? and num_part = ?"
            cmd_auto.Parameters.Append(cmd_auto.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(cuenta_mst)))
            cmd_auto.Parameters.Append(cmd_auto.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
            ' The read-only recordset is only used to test EOF; the row's values are never read.
            rst_auto.Open(cmd_auto, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rst_auto.EOF = False Then
                Try
                    Dim cmd_upd As New ADODB.Command
                    cmd_upd.ActiveConnection = dbs
                    ' Time and date come from the local clock as text in HH:mm:ss and dd/MM/yyyy
                    ' form, and temp1 is set back to '0'.
                    cmd_upd.CommandText = "update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?"
                    cmd_upd.Parameters.Append(cmd_upd.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(cuenta_mst)))
                    cmd_upd.Parameters.Append(cmd_upd.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
                    cmd_upd.Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.7 - autotest_CID update" & ex.Message)
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID update - " & cuenta_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
            Else
                Try
                    Dim cmd_ins As New ADODB.Command
                    cmd_ins.ActiveConnection = dbs
                    ' First test from this account and partition: the row is created with the same
                    ' values the update would have written.
                    cmd_ins.CommandText = "insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "',?,?)"
                    cmd_ins.Parameters.Append(cmd_ins.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(cuenta_mst)))
                    cmd_ins.Parameters.Append(cmd_ins.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, CStr(num_part)))
                    cmd_ins.Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.7 - autotest_CID update" & ex.Message)
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID insert - " & cuenta_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
            End If
            ' Reached after either branch, because both of them catch their own errors.
            rst_auto.Close()
            Try
                ' The language setting only changes the operator label, which is element 10 of the
                ' 14-element history array; the last element is Nothing.
                If (idioma = "English") Then
                    Call hist_dat_id({cuenta_mst, num_part, codigo, extra1, extra2, descrip, zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", suc_desc, cta_suc, Nothing})
                Else
                    Call hist_dat_id({cuenta_mst, num_part, codigo, extra1, extra2, descrip, zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", suc_desc, cta_suc, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs even if writing the history failed, because that step has its own Try.
            Call elim_tmp(cuenta_mst, num_part, zona, particion, "ATNR", "", "")
            ' Fifteen slots, from 0 to 14: 9 and 10 are empty strings, 11 to 13 are the empty
            ' num_id_prim values, and 14 is never set.
            Dim array_sms_mail(14) As String

            array_sms_mail(0) = cuenta_mst
            array_sms_mail(1) = zona
            array_sms_mail(2) = particion
            array_sms_mail(3) = extra1
            array_sms_mail(4) = extra2
            array_sms_mail(5) = codigo
            array_sms_mail(6) = descrip
            array_sms_mail(7) = num_part
            array_sms_mail(8) = evento


            array_sms_mail(9) = ""
            array_sms_mail(10) = ""
            array_sms_mail(11) = num_id_prim(0)
            array_sms_mail(12) = num_id_prim(1)
            array_sms_mail(13) = num_id_prim(2)

            ' ----- activa hilo para el envio de sms por destinatario --------
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            ' The array is passed as the thread's start argument, and this method returns without
            ' waiting for the notices to be sent.
            thread_sms_whats.Start(array_sms_mail)


        Catch ex As Exception
            ' Reached when the lookup or a later step fails; if that happens before Start, no
            ' notices are sent for this test.
            Err.Clear()
            If Not (rst_auto) Is Nothing Then
                ' A State above zero means the recordset is still open, so it is closed only when
                ' the failure came before the close above.
                If rst_auto.State > 0 Then rst_auto.Close()
                rst_auto = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.7 - autotest_CID " & ex.Message)
            Call errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest_CID - " & cuenta_mst & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Sub


End Module
