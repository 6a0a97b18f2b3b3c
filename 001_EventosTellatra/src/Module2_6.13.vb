Partial Module Module2_6

    ''' <summary>
    ''' The caller must fill the array in this fixed order, indexes 0 to 11. Steps run in order:
    ''' upsert the test row, write history, clear timers, then notify.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m6 As Object())
        Dim cuentamst = array_test_m6(0)
        Dim num_part = array_test_m6(1)
        Dim codigo = array_test_m6(2)
        Dim event_ns = array_test_m6(3)
        Dim mapa = array_test_m6(4)
        Dim zona = array_test_m6(5)
        Dim descrip = array_test_m6(6)
        Dim cliente = array_test_m6(7)
        Dim key = array_test_m6(8)
        Dim type = array_test_m6(9)
        Dim cid1 = array_test_m6(10)
        Dim cid2 = array_test_m6(11)

        Dim grupo_sms As New ADODB.Recordset
        ' Its three used slots stay empty here and reach array_sms slots 11 to 13 unchanged.
        Dim puls_auto_sms(3) As String
        puls_auto_sms(0) = ""
        puls_auto_sms(1) = ""
        puls_auto_sms(2) = ""
        Try
            ' The read is only used to decide between update and insert for this account and
            ' partition.
            grupo_sms.Open(comando_autotest("select * from autotest where cuenta_mst = ? and num_part = ?", cuentamst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not grupo_sms.EOF Then
                Try
                    ' Resets temp1 to '0' and stores local time and date as text, for example
                    ' 14:05:09 in 24-hour form and day/month/year. A failure is only logged, and
                    ' history and notifications still run.
                    comando_autotest("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuentamst, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.6 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID update - " & cuentamst & " - " & cliente & " num_part: " & num_part & " codigo: " & codigo & " particion:" & key & " descrip: " & descrip)
                End Try
            Else 'para agregar al autotest
                Try
                    ' Runs when no row exists yet, so the first test from a partition creates its
                    ' row with the same values the update would write.
                    comando_autotest("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)" & _
                                "values('0',?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                cuentamst, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.6 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID insert - " & cuentamst & " - " & cliente & " num_part: " & num_part & " codigo: " & codigo & " particion:" & key & " descrip: " & descrip)
                End Try
            End If
            ' The recordset is closed before the history write because only its EOF check was
            ' needed.
            grupo_sms.Close()
            'hist y eliminar y sms 

            'hist by id_cte
            Try
                ' idioma only picks the language of the operator text saved with the history
                ' entry.
                If idioma = "English" Then
                    hist_dat_id(cuentamst, num_part, codigo, mapa, zona, descrip, cliente, key, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", cid1, cid2, Nothing)
                Else
                    hist_dat_id(cuentamst, num_part, codigo, mapa, zona, descrip, cliente, key, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", cid1, cid2, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs after the history write, whether or not that write failed.
            elim_tmp(cuentamst, num_part, cliente, key, "ATNR", "", "")
            ' Holds 15 slots. Slots 9 and 10 are empty, and slot 14 is left unset.
            Dim array_sms(14) As String
            array_sms(0) = cuentamst
            array_sms(1) = cliente
            array_sms(2) = key
            array_sms(3) = mapa
            array_sms(4) = zona
            array_sms(5) = codigo
            array_sms(6) = descrip
            array_sms(7) = num_part
            array_sms(8) = event_ns
            array_sms(9) = ""
            array_sms(10) = ""
            array_sms(11) = puls_auto_sms(0)
            array_sms(12) = puls_auto_sms(1)
            array_sms(13) = puls_auto_sms(2)

            ' The notifications run on their own thread, so this method returns without waiting
            ' for them.
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)

            thread_sms_whats.Start(array_sms)
        Catch ex As Exception

            Err.Clear()
            ' Reached when the open, elim_tmp or thread start fails. The notifications are then
            ' skipped, and the recordset is closed only if its State shows it is still open.
            If Not grupo_sms Is Nothing Then
                If grupo_sms.State > 0 Then grupo_sms.Close()
                grupo_sms = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.6 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID - " & cuentamst & " - " & cliente & " num_part: " & num_part & " codigo: " & codigo & " particion:" & key & " descrip: " & descrip)

        End Try


    End Sub

    'comando con parametros para la tabla autotest
    Private Function comando_autotest(ByVal sql As String, ByVal ParamArray valores As Object()) As ADODB.Command
        ' Every command uses the shared dbs connection. Callers either Execute it or pass it to
        ' Recordset.Open.
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Prefixing "" turns Nothing into an empty string. Values bind to the ? markers in the
            ' order they are passed.
            Dim texto As String = CStr("" & valor)
            ' The size is the text length, but never below 1, so an empty value still gets a valid
            ' size.
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

End Module
