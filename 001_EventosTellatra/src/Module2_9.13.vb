Imports System.Data.OleDb
Imports ADODB
Imports System.Threading
Imports System.Configuration.ConfigurationSettings
Imports Eventos_Tellatra.wsTigoPushSMS
Imports System.Net.Sockets
Imports System.Data.SqlClient

Partial Module Module2_9

    ''' <summary>
    ''' Binds codigo and num_part, in that order, to the first and second "?" placeholders, so any
    ''' SQL passed in must use exactly those two. Other values must already be joined into the SQL
    ''' text.
    ''' </summary>
    Private Function autotest_command(ByVal sql As String, ByVal codigo As Object, ByVal num_part As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, codigo))
        cmd.Parameters.Append(cmd.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, num_part))
        Return cmd
    End Function

    ''' <summary>
    ''' array_test_m9 needs at least 12 elements. These reads run before the Try, so a shorter array
    ''' throws to the caller.
    ''' </summary>
    Friend Sub autotest_CID(ByVal array_test_m9 As Object())
        Dim codigo As Object = array_test_m9(0)
        Dim num_part As Object = array_test_m9(1)
        Dim cod_event As Object = array_test_m9(2)
        Dim desc_event As Object = array_test_m9(3)
        Dim sector As Object = array_test_m9(4)
        Dim usercode As Object = array_test_m9(5)
        Dim ln1 As Object = array_test_m9(6)
        Dim ln2 As Object = array_test_m9(7)
        Dim ln3 As Object = array_test_m9(8)
        Dim dtc As Object = array_test_m9(9)
        Dim msg_wa As Object = array_test_m9(10)
        Dim notify_old As Object = array_test_m9(11)

        Dim rs00 As New Recordset
        ' The array has four slots, indexes 0 to 3, but only 0 to 2 are set, so slot 3 stays
        ' Nothing.
        Dim credenciales(3) As String
        credenciales(0) = ""
        credenciales(1) = ""
        credenciales(2) = ""

        Try
            ' The row is only checked for existence, so a read-only cursor is enough.
            rs00.Open(autotest_command("select * from autotest where cuenta_mst = ? and num_part = ?", codigo, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs00.EOF Then
                Try
                    ' temp1 is reset to '0', and the local time and date are written as text such
                    ' as "14:05:09" and "03/07/2024".
                    autotest_command("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", codigo, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.9 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID update - " & codigo & " - " & ln2 & " num_part: " & num_part & " codigo: " & cod_event & " particion:" & ln3 & " descrip: " & ln1)
                End Try
            Else
                ' With no row yet for this account and partition, one is created with the same
                ' values an update would set.
                Try
                    autotest_command("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "',?,?)", codigo, num_part).Execute()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.9 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID insert - " & codigo & " - " & ln2 & " num_part: " & num_part & " codigo: " & cod_event & " particion:" & ln3 & " descrip: " & ln1)
                End Try
            End If
            rs00.Close()

            Try
                ' Only the exact value "English" selects the English dispatch text. Every other
                ' value of idioma gets the Spanish text.
                If idioma = "English" Then
                    hist_dat_id(codigo, num_part, cod_event, sector, usercode, ln1, ln2, ln3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", msg_wa, notify_old, Nothing)
                Else
                    hist_dat_id(codigo, num_part, cod_event, sector, usercode, ln1, ln2, ln3, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", msg_wa, notify_old, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - AutoTest CID - Histdat - Cierre_CID")
            End Try

            ' elim_tmp has no inner Try, so an error here goes to the outer handler and no
            ' notification thread is started.
            elim_tmp(codigo, num_part, ln2, ln3, "ATNR", "", "")

            ' The order here differs from the input array: ln2 is at 1, ln3 at 2 and num_part at
            ' 7. Indexes 9 and 10 are empty strings, and index 14 is Nothing.
            Dim transfer_args() As String = New String(14) {codigo, ln2, ln3, sector, usercode, cod_event, ln1, num_part, desc_event, "", "", credenciales(0), credenciales(1), credenciales(2), Nothing}

            ' No earlier thread is awaited, so several notifications can run at once.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(transfer_args)
        Catch ex As Exception
            Err.Clear()
            ' The recordset is closed only if it is still open, since the error may have occurred
            ' before Open or after Close.
            If Not rs00 Is Nothing Then
                If rs00.State > ObjectStateEnum.adStateClosed Then
                    rs00.Close()
                End If
                rs00 = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.9 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - autotest_CID - " & codigo & " - " & ln2 & " num_part: " & num_part & " codigo: " & cod_event & " particion:" & ln3 & " descrip: " & ln1)
        End Try
    End Sub
End Module
