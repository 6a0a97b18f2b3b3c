' Records an automatic-test signal for one account and partition, then writes it to history and
' starts notifications. autotest_cmd builds ADODB commands on the shared connection dbs, binding
' each extra value to a ? placeholder. autotest_CID uses it to look up the autotest row. It
' refreshes that row's time and date if found, or inserts one if not. It then writes a history
' entry, calls elim_tmp and hands notification to a new thread.
Imports System.ServiceProcess
Imports System.Threading
Imports ADODB
Imports System.Net.Mail
Imports System.Reflection
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Module Module2_6

    ''' <summary>
    ''' Each value becomes an input adVarChar parameter, bound in order to the ? placeholders. Its
    ''' size is clamped to at least 1, so "" gets size 1 and "1234" gets size 4.
    ''' </summary>
    Private Function autotest_cmd(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = Convert.ToString(valor)
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Reads indices 0 to 11 of the array in a fixed order, so a shorter array throws before the
    ''' try block.
    ''' </summary>
    Private Sub autotest_CID(ByVal array_test_m6() As Object)

        Dim mon As Object = array_test_m6(0)
        Dim np As Object = array_test_m6(1)
        Dim codigo As Object = array_test_m6(2)
        Dim punto As Object = array_test_m6(3)
        Dim zona_t As Object = array_test_m6(4)
        Dim p As Object = array_test_m6(5)
        Dim dx As Object = array_test_m6(6)
        Dim sentido As Object = array_test_m6(7)
        Dim par As Object = array_test_m6(8)
        Dim mod_lect As Object = array_test_m6(9)
        Dim street As Object = array_test_m6(10)
        Dim no_ext As Object = array_test_m6(11)

        Dim rs4_at As New ADODB.Recordset
        Dim array_card_sms_mail(3) As String
        array_card_sms_mail(0) = ""
        array_card_sms_mail(1) = ""
        array_card_sms_mail(2) = ""

        Try

            ' Only whether a row exists is used, so a read-only cursor is enough.
            rs4_at.Open(autotest_cmd("select * from autotest where cuenta_mst = ? and num_part = ?", mon, np), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If Not rs4_at.EOF = True Then

                Try

                    ' Time and date go in as literals formatted HH:mm:ss and dd/MM/yyyy; only
                    ' account and partition are bound parameters.
                    autotest_cmd("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", mon, np).Execute()

                Catch ex As Exception

                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.6 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID update - " & mon & " - " & sentido & " num_part: " & np & " codigo: " & codigo & " particion:" & par & " descrip: " & dx)

                End Try

            Else

                Try

                    ' If a signal already has a row, the update branch refreshes it instead of
                    ' adding another.
                    autotest_cmd("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy") & "',?,?)", mon, np).Execute()

                Catch ex As Exception

                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.6 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID insert - " & mon & " - " & sentido & " num_part: " & np & " codigo: " & codigo & " particion:" & par & " descrip: " & dx)

                End Try

            End If

            ' Closed before the history and notification steps, so the recordset is not held open
            ' during them.
            rs4_at.Close()

            Try

                ' The idioma setting selects the language of the dispatcher label stored in
                ' history.
                If idioma = "English" Then
                    hist_dat_id(mon, np, codigo, zona_t, p, dx, sentido, par, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", street, no_ext, Nothing)

                Else
                    hist_dat_id(mon, np, codigo, zona_t, p, dx, sentido, par, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", street, no_ext, Nothing)
                End If

            Catch ex As Exception

                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AutoTest CID - Histdat - Cierre_CID")

            End Try

            ' Still runs if the history write failed, because that failure is caught above. It is
            ' skipped if the select throws.
            elim_tmp(mon, np, sentido, par, "ATNR", "", "")

            ' Positions must match what verifica_group_sms_mail_notify expects; slots 9 and 10 are
            ' empty strings, and 11 to 13 are the blank entries set above.
            Dim arg_sms_mail() As String = {mon, sentido, par, zona_t, p, codigo, dx, np, punto, "", "", array_card_sms_mail(0), array_card_sms_mail(1), array_card_sms_mail(2), Nothing}
            ' thread_sms_whats is shared, so each call replaces the previous reference.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(arg_sms_mail)

        Catch ex As Exception

            Err.Clear()

            ' Closes the recordset only when State is above 0, so a failure after Open does not
            ' leave it open.
            If Not rs4_at Is Nothing Then
                If rs4_at.State > 0 Then
                    rs4_at.Close()
                End If
                rs4_at = Nothing
            End If

            eventlog_control.WriteEntry("error :Module2.6 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - autotest_CID - " & mon & " - " & sentido & " num_part: " & np & " codigo: " & codigo & " particion:" & par & " descrip: " & dx)

        End Try

    End Sub

End Module
