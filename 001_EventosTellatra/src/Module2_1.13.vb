Imports System.Threading

Partial Module Module2_1
    ''' <summary>
    ''' Expects a 12-element array in a fixed order. It stores or refreshes the autotest row, writes
    ''' history, calls elim_tmp, then starts the notification thread. Any failure outside the inner
    ''' Try blocks skips all the remaining steps.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m1() As Object)
        Dim cuenta_mst As Object = array_test_m1(0)
        Dim num_part As Object = array_test_m1(1)
        Dim codigo As Object = array_test_m1(2)
        Dim descrip As Object = array_test_m1(3)
        Dim tipo As Object = array_test_m1(4)
        Dim descrip_grupo As Object = array_test_m1(5)
        Dim particion As Object = array_test_m1(6)
        Dim grupo As Object = array_test_m1(7)
        Dim zona_sector As Object = array_test_m1(8)
        Dim tipo_descrip As Object = array_test_m1(9)
        Dim reportar_a As Object = array_test_m1(10)
        Dim tipo_alarma As Object = array_test_m1(11)

        Dim rs As New ADODB.Recordset
        ' The first three entries are set to empty strings and go out as the zone/sector code
        ' slots of the notification arguments.
        Dim array_cod_zona_sector(3) As String
        array_cod_zona_sector(0) = ""
        array_cod_zona_sector(1) = ""
        array_cod_zona_sector(2) = ""
        Try

            ' The select only decides between update and insert; no column of the row is read,
            ' only EOF.
            rs.Open(autotest_comando("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then
                Try
                    ' Resets temp1 to '0' and stamps the current local time and date as text, for
                    ' example 14:05:09 in HH:mm:ss and day/month/year in dd/MM/yyyy.
                    autotest_comando("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_mst, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.1 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID update - " & cuenta_mst & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_sector & " descrip: " & particion)
                End Try
            Else
                Try
                    ' When no row exists for this account and partition, the row is created with
                    ' the same values the update would write.
                    autotest_comando("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0',?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_mst, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.1 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID insert - " & cuenta_mst & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_sector & " descrip: " & particion)
                End Try
            End If
            rs.Close()
            Try
                ' Only the exact value "English" gives the English operator text; any other value
                ' of idioma, including an empty one, writes the Spanish text.
                Select Case idioma
                    Case "English"
                        ' The array is positional for hist_dat_id: time, date and the operator
                        ' text sit after zona_sector, and the last slot is Nothing.
                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, descrip_grupo, particion, grupo, zona_sector, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", reportar_a, tipo_alarma, Nothing})
                    Case Else
                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, descrip_grupo, particion, grupo, zona_sector, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", reportar_a, tipo_alarma, Nothing})
                End Select
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs whether or not the history write succeeded, with the account, partition, group,
            ' zone/sector and "ATNR".
            elim_tmp(cuenta_mst, num_part, grupo, zona_sector, "ATNR", "", "")
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            ' The String() literal converts each Object argument to text. The 15 positions must
            ' match what verifica_group_sms_mail_notify reads, and the last one is Nothing.
            thread_sms_whats.Start(New String() {cuenta_mst, grupo, zona_sector, tipo, descrip_grupo, codigo, particion, num_part, descrip, "", "", array_cod_zona_sector(0), array_cod_zona_sector(1), array_cod_zona_sector(2), Nothing})
        Catch ex As Exception
            Err.Clear()
            ' Closes the recordset only when it is still open (State above 0), since the failure
            ' may come before Open or after Close.
            If Not IsNothing(rs) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.1 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest_CID - " & cuenta_mst & " - " & grupo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_sector & " descrip: " & particion)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a command on the shared connection dbs, with one input parameter per value in the
    ''' order of the ? marks.
    ''' </summary>
    Private Function autotest_comando(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Concatenating with "" turns Nothing into an empty string and other values into their
            ' text.
            Dim texto As String = "" & valor
            ' The size is the text length, but never less than 1, so an empty value still gets
            ' size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
        Next
        Return cmd
    End Function
End Module
