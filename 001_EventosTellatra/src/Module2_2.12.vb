Partial Module Module2_2

    ''' <summary>
    ''' Appending an empty string turns Nothing into an empty string, and each single quote is
    ''' doubled so the value stays inside a quoted SQL literal; for example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Return Replace(CStr(valor & ""), "'", "''")
    End Function

    ''' <summary>
    ''' Expects an array of at least 12 values in a fixed order. It upserts the autotest row for the
    ''' account and partition, writes a history entry, clears temporary records tagged ATNR, then
    ''' starts notification on a background thread.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m2() As Object)
        Dim cuenta_mst As Object = array_test_m2(0)
        Dim num_part As Object = array_test_m2(1)
        Dim codigo As Object = array_test_m2(2)
        Dim part_evento As Object = array_test_m2(3)
        Dim particion As Object = array_test_m2(4)
        Dim sub_part As Object = array_test_m2(5)
        Dim nom_abr As Object = array_test_m2(6)
        Dim part As Object = array_test_m2(7)
        Dim descrip As Object = array_test_m2(8)
        Dim zona As Object = array_test_m2(9)
        Dim zona_p As Object = array_test_m2(10)
        Dim grupos_asig_aux As Object = array_test_m2(11)

        Dim rs_test As New ADODB.Recordset
        Dim grupos_DisSch(3) As String

        grupos_DisSch(0) = ""
        grupos_DisSch(1) = ""
        grupos_DisSch(2) = ""

        Try

            ' The recordset only checks whether a row exists for this account and partition.
            rs_test.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_test.EOF = False Then

                Try

                    ' Resets temp1 to '0' and stores the current local time and date as text in
                    ' HH:mm:ss and dd/MM/yyyy form.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now.ToUniversalTime()).ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format((Now.ToUniversalTime()).ToLocalTime(), "dd/MM/yyyy") & "' " &
                            "where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'")
                Catch ex As Exception
                    ' A failed update is logged but does not stop the history entry or the
                    ' notification that follow.
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID update - " & cuenta_mst & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip & " descrip: " & nom_abr)
                End Try
            Else

                Try

                    ' No row exists yet, so one is created with the same values the update would
                    ' have written.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)" &
                                    "values('0','" & Format((Now.ToUniversalTime()).ToLocalTime(), "HH:mm:ss") & "','" & Format((Now.ToUniversalTime()).ToLocalTime(), "dd/MM/yyyy") & "','" &
                                    texto_sql(cuenta_mst) & "','" & texto_sql(num_part) & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.2 - autotest_CID update" & ex.Message)
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID insert - " & cuenta_mst & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip & " descrip: " & nom_abr)
                End Try

            End If
            ' The recordset is closed here on success; the outer handler closes it only if an
            ' exception leaves it open.
            rs_test.Close()


            'ADD 26-01-2018
            'Display del DispatchSystem
            Try

                ' Only the exact value "English" selects English text; any other value, including
                ' empty, gives the Spanish text.
                If idioma = "English" Then
                    Call hist_dat_id(cuenta_mst, num_part, codigo, particion, sub_part, nom_abr, part, descrip, Format((Now.ToUniversalTime()).ToLocalTime(), "HH:mm:ss"), Format((Now.ToUniversalTime()).ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", zona_p, grupos_asig_aux, Nothing)
                Else
                    Call hist_dat_id(cuenta_mst, num_part, codigo, particion, sub_part, nom_abr, part, descrip, Format((Now.ToUniversalTime()).ToLocalTime(), "HH:mm:ss"), Format((Now.ToUniversalTime()).ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", zona_p, grupos_asig_aux, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            'ADD 26-01-2018

            Call elim_tmp(cuenta_mst, num_part, part, descrip, "ATNR", "", "")

            ' Holds 15 slots, of which 0 to 13 are filled. Slots 9 and 10 are empty strings, and
            ' slots 11 to 13 copy grupos_DisSch, which is still all empty strings on this path.
            Dim grupos_asig(14) As String

            grupos_asig(0) = cuenta_mst
            grupos_asig(1) = part
            grupos_asig(2) = descrip
            grupos_asig(3) = particion
            grupos_asig(4) = sub_part
            grupos_asig(5) = codigo
            grupos_asig(6) = nom_abr
            grupos_asig(7) = num_part
            grupos_asig(8) = part_evento
            grupos_asig(9) = ""
            grupos_asig(10) = ""
            grupos_asig(11) = grupos_DisSch(0)
            grupos_asig(12) = grupos_DisSch(1)
            grupos_asig(13) = grupos_DisSch(2)

            ' The field holds only the most recently started thread, and each call replaces it.
            ' The sub returns without waiting for the SMS, messaging and mail work to finish.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(grupos_asig)

        Catch ex As Exception
            ' This handler is reached when the select, elim_tmp or the thread start fails. In that
            ' case no notification thread is started for this event.
            Err.Clear()
            ' State greater than zero means the recordset is still open, so it is closed before
            ' being released.
            If rs_test Is Nothing = False Then
                If rs_test.State > 0 Then rs_test.Close()
                rs_test = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.2 - autotest_CID " & ex.Message)
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest_CID - " & cuenta_mst & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip & " descrip: " & nom_abr)
        End Try

    End Sub

End Module
