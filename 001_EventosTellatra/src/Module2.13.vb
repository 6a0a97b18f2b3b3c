Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Threading
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Module Module2

    ''' <summary>
    ''' Handles one self-test signal in a fixed order: write the autotest row for the account and
    ''' partition, record a history entry, clear pending timers with elim_tmp, then start the
    ''' SMS/e-mail check on its own thread. The caller must pass at least twelve elements, read by
    ''' position from index 0 to 11.
    ''' </summary>
    Friend Sub autotest_CID(array_test_m0 As Object())

        Dim cuentamst As Object = array_test_m0(0)
        Dim num_part As Object = array_test_m0(1)
        Dim codigo As Object = array_test_m0(2)
        Dim particion As Object = array_test_m0(3)
        Dim rowid_data As Object = array_test_m0(4)
        Dim sISA As Object = array_test_m0(5)
        Dim dia_s As Object = array_test_m0(6)
        Dim unidad_s As Object = array_test_m0(7)
        Dim zona_s As Object = array_test_m0(8)
        Dim len_s As Object = array_test_m0(9)
        Dim cid_s As Object = array_test_m0(10)
        Dim rowid_s As Object = array_test_m0(11)
        ' Declared with upper bound 14, so it has fifteen slots; indexes 0 to 13 are filled below
        ' and index 14 stays Nothing.
        Dim arguments(14) As String
        ' The first three entries are empty strings, so arguments 11 to 13 are always passed as
        ' empty strings.
        Dim array_zona_mut() As String = {"", "", "", Nothing}

        Dim POINTER As ADODB.Recordset = New ADODB.Recordset
        ' Single quotes are doubled so the values can sit inside quoted SQL literals, for example
        ' a'b becomes a''b.
        Dim cuentamst_sql As String = Replace(Convert.ToString(cuentamst), "'", "''")
        Dim num_part_sql As String = Replace(Convert.ToString(num_part), "'", "''")
        Try
            ''IDENTIFICACION DE EQUIPOS - AUTOTEST CID
            POINTER.Open("select * from autotest where cuenta_mst = '" & cuentamst_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            With POINTER
                ' If a row already exists for this account and partition it is updated in place;
                ' otherwise a new row is inserted.
                If Not (.EOF) Then
                    Try
                        ' Resets temp1 to '0' and stores the current local time and date as text,
                        ' formatted HH:mm:ss and dd/MM/yyyy.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & cuentamst_sql & "' and num_part = '" & num_part_sql & "'")
                    Catch errtp As Exception
                        ' A failed update or insert is logged here but not rethrown, so the
                        ' history entry and notification check still run.
                        Err.Clear()
                        eventlog_control.WriteEntry("error :Module2.0 - autotest_CID update" & errtp.Message)
                        errors_log(errtp.Message, "Servicio Eventos - Module2.0 - autotest_CID update - " & cuentamst & " - " & unidad_s & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_s & " descrip: " & dia_s)
                    End Try
                Else
                    Try
                        dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & cuentamst_sql & "','" & num_part_sql & "')")
                    Catch errtp As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("error :Module2.0 - autotest_CID update" & errtp.Message)
                        errors_log(errtp.Message, "Servicio Eventos - Module2.0 - autotest_CID insert - " & cuentamst & " - " & unidad_s & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_s & " descrip: " & dia_s)
                    End Try
                End If
                ' Closed on the normal path; if an exception skips this, the outer Catch closes it
                ' when its State is nonzero.
                .Close()
            End With
            Try
                ' When idioma is "English", the operator text in the history entry is English; any
                ' other value gives the Spanish text.
                If idioma = "English" Then
                    hist_dat_id_m0({cuentamst, num_part, codigo, rowid_data, sISA, dia_s, unidad_s, zona_s, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", cid_s, rowid_s, Nothing})
                Else
                    hist_dat_id_m0({cuentamst, num_part, codigo, rowid_data, sISA, dia_s, unidad_s, zona_s, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", cid_s, rowid_s, Nothing})
                End If
            Catch errtp As Exception
                Err.Clear()
                errors_log(errtp.Message, "Servicio Eventos - Module2.0 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' Runs even when the history write failed, because that write has its own Try.
            elim_tmp(cuentamst, num_part, unidad_s, zona_s, "ATNR", "", "")

            ''VERIFICACION PARA ENVIO DE WS SMS/MAIL
            arguments(0) = cuentamst
            arguments(1) = unidad_s
            arguments(2) = zona_s
            arguments(3) = rowid_data
            arguments(4) = sISA
            arguments(5) = codigo
            arguments(6) = dia_s
            arguments(7) = num_part
            arguments(8) = particion
            arguments(9) = ""
            arguments(10) = ""
            arguments(11) = array_zona_mut(0)
            arguments(12) = array_zona_mut(1)
            arguments(13) = array_zona_mut(2)

            ' The check runs on a separate thread, so this method returns without waiting for it.
            ' The thread receives the arguments array as its single Object parameter.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(arguments)

        Catch errtp As Exception
            Err.Clear()
            ' The recordset is closed only when State is nonzero, meaning it is still open. The
            ' reference is then set to Nothing.
            If POINTER IsNot Nothing Then
                If POINTER.State > 0 Then
                    POINTER.Close()
                End If
                POINTER = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.0 - autotest_CID " & errtp.Message)
            ' The log entry includes the account, unit, partition number, code and zone, so a
            ' failure can be traced to the device that sent the signal.
            errors_log(errtp.Message, "Servicio Eventos - Module2.0 - autotest_CID - " & cuentamst & " - " & unidad_s & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zona_s & " descrip: " & dia_s)
        End Try

    End Sub

End Module
