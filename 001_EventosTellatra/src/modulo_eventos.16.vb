' Records a closing event for one account partition across several tables on the shared connection
' dbs. varios_cierre marks the cierre row closed, inserting it when absent, then clears the
' apertura flag, flips the horario flags, asks elim_tmp to drop pending CINR and RPCI timers, and
' restarts the autotest timer when that row is not synchronous. Each table step has its own Try,
' so a failure is logged through errors_log and the later steps still run. fecha_mon and hora_mon
' must already hold the event's date and time before the call.
Imports ADODB
Imports System.ServiceProcess
Imports System.IO.Ports
Partial Public Class modulo_eventos

    ''' <summary>
    ''' Returns True once every step has been attempted, even if some failed and were only logged.
    ''' It returns False only when an exception reaches the outer Catch, which has no Return.
    ''' </summary>
    Private Function varios_cierre(cuenta_m2 As String, num_part_m2 As String, nom_cuenta_m2 As String, particion_m2 As String) As Boolean
        Dim rs2_m2 As ADODB.Recordset
        Dim rs_m2 As ADODB.Recordset
        Dim rs5_m2 As ADODB.Recordset
        Dim rs_auto As ADODB.Recordset
        ' Doubling single quotes keeps a value with an apostrophe from ending the SQL literal,
        ' e.g. a'b becomes a''b. The log messages still use the raw values.
        Dim cuenta_sql As String = Replace(cuenta_m2, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m2, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m2, "'", "''")
        Dim particion_sql As String = Replace(particion_m2, "'", "''")
        Try

            Try
                rs_m2 = New ADODB.Recordset
                ' The recordset only tests whether the row exists.
                rs_m2.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Updating an existing row instead of inserting means a repeated closing only
                ' refreshes its date and time rather than adding another row.
                If rs_m2.EOF = False Then
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    ' nom_cuenta and particion are written only here, so an existing row keeps its
                    ' stored name and partition.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' The recordset is closed on both the success path and in Catch. Finally only
                ' drops the reference.
                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > 0 Then
                        rs_m2.Close()
                    End If
                End If
            Catch ex As Exception
                ' The exception is swallowed after logging, so the apertura, horario and autotest
                ' steps still run.
                Err.Clear()
                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > 0 Then
                        rs_m2.Close()
                    End If
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs_m2 = Nothing
            End Try

            Try
                rs2_m2 = New ADODB.Recordset
                rs2_m2.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Unlike cierre, apertura and horario rows are only updated, never created, so an
                ' account without them is left unchanged.
                If rs2_m2.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs2_m2 Is Nothing Then
                    If rs2_m2.State > 0 Then
                        rs2_m2.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs2_m2 Is Nothing Then
                    If rs2_m2.State > 0 Then
                        rs2_m2.Close()
                    End If
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs2_m2 = Nothing
            End Try

            Try
                rs5_m2 = New ADODB.Recordset
                rs5_m2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs5_m2.EOF = False Then
                    ' Both flags are set together and opposite, so the schedule row reads closed.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs5_m2 Is Nothing Then
                    If rs5_m2.State > 0 Then
                        rs5_m2.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs5_m2 Is Nothing Then
                    If rs5_m2.State > 0 Then
                        rs5_m2.Close()
                    End If
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs5_m2 = Nothing
            End Try

            ' This call sits outside any inner Try. An exception from it skips the autotest step
            ' and goes to the outer Catch, which makes the function return False.
            Call elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "CINR", "RPCI", "") ' Elimino temporizadores si los hubiese.

            Try
                rs_auto = New ADODB.Recordset()
                rs_auto.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_auto.EOF = False Then
                    ' A null sincronico leaves the timer untouched, the same as a synchronous
                    ' account.
                    If Not IsDBNull(rs_auto.Fields("sincronico").Value) Then
                        ' The comparison is on text, so it matches the string form the stored
                        ' boolean converts to.
                        If rs_auto.Fields("sincronico").Value.ToString() = "False" Then
                            ' temp1 goes back to 0 and hor_ini and fecha are stamped from the
                            ' machine clock in local time, not from fecha_mon and hora_mon.
                            ' ToUniversalTime followed by ToLocalTime gives local time again.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If Not rs_auto Is Nothing Then
                    If rs_auto.State > 0 Then
                        rs_auto.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_auto Is Nothing Then
                    If rs_auto.State > 0 Then
                        rs_auto.Close()
                    End If
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - autotest - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs_auto = Nothing
            End Try
            ' This line is reached even when inner steps failed, since their handlers do not
            ' rethrow.
            Return True

        Catch ex As Exception
            ' The outer Catch closes whichever recordsets are still open, because the error may
            ' have left any of them open. It then logs and falls out without a Return, so the
            ' Boolean result is its default False.
            Err.Clear()
            If Not rs2_m2 Is Nothing Then
                If rs2_m2.State > 0 Then rs2_m2.Close()
                rs2_m2 = Nothing
            End If
            If Not rs_m2 Is Nothing Then
                If rs_m2.State > 0 Then rs_m2.Close()
                rs_m2 = Nothing
            End If
            If Not rs5_m2 Is Nothing Then
                If rs5_m2.State > 0 Then rs5_m2.Close()
                rs5_m2 = Nothing
            End If
            If Not rs_auto Is Nothing Then
                If rs_auto.State > 0 Then rs_auto.Close()
                rs_auto = Nothing
            End If
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre -  " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
    End Function

End Class
