' Records an autotest signal for an account and partition. It first looks up the autotest table
' and then either updates or inserts a row, setting temp1 to '0' and storing the current local
' time and date. It then writes a history entry, calls elim_tmp with "ATNR", and hands a
' notification array to a background thread. All values arrive in one positional Object array and
' feed every step. The table write and the history step each log their own failures and let
' processing continue, while any other failure is logged by the outer handler after it releases
' the recordset.
Imports System
Imports ADODB
Imports System.Net.Sockets
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Threading.Thread
Imports System.Security.Cryptography
Imports System.Security

Partial Module Module2_3

#Region "Autotest CID"
    ''' <summary>
    ''' array_test_m3 must hold at least 12 elements in fixed order, from index 0 (account) to 11
    ''' (priority); a shorter array throws on indexing, and the outer catch logs that failure.
    ''' </summary>
    Private Sub autotest_CID(ByVal array_test_m3 As Object())

        Dim cuentamst As Object
        Dim numpart As Object
        Dim codigo As Object
        Dim miperifericos As Object
        Dim nombre As Object
        Dim falla As Object
        Dim id_alarm_ As Object
        Dim id_gest_al As Object
        Dim particion As Object
        Dim descrip As Object
        Dim modelo As Object
        Dim prioridad As Object
        Dim rs As New Recordset
        ' The array has an upper bound of 3, so it has four slots, but only slots 0 to 2 are set,
        ' and they become slots 11 to 13 of the notification array.
        Dim array_notis(3) As String
        array_notis(0) = ""
        array_notis(1) = ""
        array_notis(2) = ""

        Try

            cuentamst = array_test_m3(0)
            numpart = array_test_m3(1)
            codigo = array_test_m3(2)
            miperifericos = array_test_m3(3)
            nombre = array_test_m3(4)
            falla = array_test_m3(5)
            id_alarm_ = array_test_m3(6)
            id_gest_al = array_test_m3(7)
            particion = array_test_m3(8)
            descrip = array_test_m3(9)
            modelo = array_test_m3(10)
            prioridad = array_test_m3(11)

            ' The lookup only decides between update and insert; single quotes are doubled so an
            ' apostrophe in an account or partition value cannot end the SQL literal early.
            rs.Open("select * from autotest where cuenta_mst = '" & Convert.ToString(cuentamst).Replace("'", "''") & "' and num_part = '" & Convert.ToString(numpart).Replace("'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then
                Try
                    ' Time and date are stored as text in HH:mm:ss and dd/MM/yyyy form, for
                    ' example 14:05:09, and the insert branch uses the same formats.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Convert.ToString(cuentamst).Replace("'", "''") & "' and num_part = '" & Convert.ToString(numpart).Replace("'", "''") & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.3 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID update - " & cuentamst & " - " & id_gest_al & " num_part: " & numpart & " codigo: " & codigo & " particion:" & particion & " descrip: " & id_alarm_)
                End Try
            Else
                Try
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Convert.ToString(cuentamst).Replace("'", "''") & "','" & Convert.ToString(numpart).Replace("'", "''") & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.3 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID insert - " & cuentamst & " - " & id_gest_al & " num_part: " & numpart & " codigo: " & codigo & " particion:" & particion & " descrip: " & id_alarm_)
                End Try
            End If
            ' The recordset is closed before the later steps, so the outer catch checks State to
            ' avoid closing it a second time.
            rs.Close()
            Try
                ' Only the label in slot 10 depends on idioma; any value other than "English" gets
                ' the Spanish label.
                If idioma = "English" Then
                    hist_dat_id(New String() {cuentamst, numpart, codigo, nombre, falla, id_alarm_, id_gest_al, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", modelo, prioridad, Nothing})
                Else
                    hist_dat_id(New String() {cuentamst, numpart, codigo, nombre, falla, id_alarm_, id_gest_al, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", modelo, prioridad, Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            ' This runs even if the history write failed, because that step has its own catch.
            elim_tmp(cuentamst, numpart, id_gest_al, particion, "ATNR", "", "")
            Dim notis As String()
            notis = {cuentamst, id_gest_al, particion, nombre, falla, codigo, id_alarm_, numpart, miperifericos, "", "", array_notis(0), array_notis(1), array_notis(2), Nothing}
            ' thread_sms_whats is a shared field, so each call replaces the reference; this sub
            ' returns without waiting, and exceptions on that thread are not caught here.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(notis)

        Catch ex As Exception
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            eventlog_control.WriteEntry("error :Module2.3 - autotest_CID " & ex.Message)
            ' Values read before a failure are included in the message, and any not yet assigned
            ' are still Nothing.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest_CID - " & cuentamst & " - " & id_gest_al & " num_part: " & numpart & " codigo: " & codigo & " particion:" & particion & " descrip: " & id_alarm_)
        End Try
    End Sub
#End Region
End Module
