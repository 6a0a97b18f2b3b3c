' Marks an account partition as closed across several ADODB tables through the shared connection
' dbs. The work happens in one function. It upserts the closing record, clears the opening flags
' in apertura and horario, calls elim_tmp with the closing event codes, and restarts the autotest
' timer for non-synchronous tests. Each table step runs in its own Try, so a failure is logged
' through errors_log and the later steps still run.
Imports System
Imports System.ServiceProcess
Imports System.Net.Sockets
Imports System.Convert
Imports System.Text.ASCIIEncoding
Imports System.DateTime
Imports System.Security.Cryptography
Imports ADODB

Partial Module Module2_5

    ''' <summary>
    ''' Returns True once every step has been attempted, even if some steps logged errors. A
    ''' Function that leaves through the outer Catch without a Return yields the default False.
    ''' </summary>
    Private Function varios_cierre(cuenta_m5 As String, num_part_m5 As String, nom_cuenta_m5 As String, particion_m5 As String) As Boolean
        Dim rs_m As Recordset
        Dim rs_m2 As Recordset
        Dim rs_m3 As Recordset
        Dim rs_m6 As Recordset
        ' Single quotes are doubled so that an apostrophe in an account or partition name does not
        ' end the SQL string literal. The raw, unescaped values are kept only for the log
        ' messages.
        Dim cuenta_q As String = Replace(cuenta_m5, "'", "''")
        Dim num_part_q As String = Replace(num_part_m5, "'", "''")
        Dim nom_cuenta_q As String = Replace(nom_cuenta_m5, "'", "''")
        Dim particion_q As String = Replace(particion_m5, "'", "''")
        Try
            ' Receives the affected-record count from each dbs.Execute call. Its value is never
            ' read afterwards.
            Dim rvalue

            'used for cierre-----------------------

            Try
                rs_m = New Recordset
                ' This recordset is read-only and serves only to test whether a row exists for
                ' this account and partition pair.
                rs_m.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_m.EOF = False Then
                    ' If the row exists, it is updated in place with the closing flag and the
                    ' module-level fecha_mon and hora_mon values. Otherwise the insert below
                    ' creates it, so at most one row per pair is added here.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", rvalue)
                Else
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_q & "','" & num_part_q & "','1','" & nom_cuenta_q & "','" & particion_q & "','" & fecha_mon & "','" & hora_mon & "')", rvalue)
                End If

                ' A State greater than zero means the recordset is still open. It is closed and
                ' released before the next table is touched.
                If Not rs_m Is Nothing Then
                    If rs_m.State > 0 Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
            Catch ex5 As Exception
                ' Clears the legacy VB Err object so it does not carry this error into the
                ' following steps.
                Err.Clear()
                If Not rs_m Is Nothing Then
                    If rs_m.State > 0 Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
                errors_log(ex5.Message, "Servicio Eventos - Module2.5 -  varios_cierre - cierre - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' used for apertura-------------------
            Try
                rs_m2 = New Recordset
                ' Unlike cierre, a missing apertura row is not created. The flag is only reset to
                ' '0' when a row already exists.
                rs_m2.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_m2.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", rvalue)
                End If

                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > 0 Then
                        rs_m2.Close()
                    End If
                    rs_m2 = Nothing
                End If
            Catch ex5 As Exception
                Err.Clear()
                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > 0 Then
                        rs_m2.Close()
                    End If
                    rs_m2 = Nothing
                End If
                errors_log(ex5.Message, "Servicio Eventos - Module2.5 -  varios_cierre - apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            'used for horario-------------
            Try
                rs_m3 = New Recordset
                ' The horario row gets both flags switched at once, apertura '0' and cierre '1',
                ' and only if the row is present.
                rs_m3.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_m3.EOF = False Then
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", rvalue)
                End If

                If Not rs_m3 Is Nothing Then
                    If rs_m3.State > 0 Then
                        rs_m3.Close()
                    End If
                    rs_m3 = Nothing
                End If
            Catch ex5 As Exception
                Err.Clear()
                If Not rs_m3 Is Nothing Then
                    If rs_m3.State > 0 Then
                        rs_m3.Close()
                    End If
                    rs_m3 = Nothing
                End If
                errors_log(ex5.Message, "Servicio Eventos - Module2.5 -  varios_cierre - horario - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' This call sits outside any inner Try. An exception thrown from elim_tmp jumps to the
            ' outer Catch and skips the autotest step entirely.
            elim_tmp(cuenta_m5, num_part_m5, nom_cuenta_m5, particion_m5, "CINR", "RPCI", "")

            ' management for autotest fo tf-------------

            Try
                rs_m6 = New Recordset
                ' Selects all columns because the sincronico field is read by name below.
                rs_m6.Open("select * from autotest where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_m6.EOF = False Then
                    If IsDBNull(rs_m6.Fields("sincronico").Value) = False Then
                        ' The field value is compared through ToString, so a boolean false,
                        ' rendered as "False", triggers the reset. A DBNull value or any other
                        ' value leaves the row untouched.
                        If rs_m6.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting to universal time and back yields local time again. For
                            ' example, 09:05:07 local is written as "09:05:07" in hor_ini, and
                            ' fecha gets the local date in dd/MM/yyyy form.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", rvalue)
                        End If
                    End If
                End If

                If Not rs_m6 Is Nothing Then
                    If rs_m6.State > 0 Then
                        rs_m6.Close()
                    End If
                    rs_m6 = Nothing
                End If
            Catch ex5 As Exception
                Err.Clear()
                If Not rs_m6 Is Nothing Then
                    If rs_m6.State > 0 Then
                        rs_m6.Close()
                    End If
                    rs_m6 = Nothing
                End If
                errors_log(ex5.Message, "Servicio Eventos - Module2.5 -  varios_cierre - autotest - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try
            ' Reached even when inner steps failed, because their exceptions were already caught
            ' and logged.
            Return True
        Catch ex5 As Exception
            ' Only reached for errors outside the inner Try blocks. All four recordsets are closed
            ' here, in whatever state the failure left them.
            Err.Clear()
            If Not rs_m2 Is Nothing Then
                If rs_m2.State > 0 Then
                    rs_m2.Close()
                End If
                rs_m2 = Nothing
            End If
            If Not rs_m Is Nothing Then
                If rs_m.State > 0 Then
                    rs_m.Close()
                End If
                rs_m = Nothing
            End If
            If Not rs_m3 Is Nothing Then
                If rs_m3.State > 0 Then
                    rs_m3.Close()
                End If
                rs_m3 = Nothing
            End If
            If Not rs_m6 Is Nothing Then
                If rs_m6.State > 0 Then
                    rs_m6.Close()
                End If
                rs_m6 = Nothing
            End If

            ' This message has no step label, unlike the per-table messages, which tells an outer
            ' failure apart from a single table step.
            errors_log(ex5.Message, "Servicio Eventos - Module2.5 -  varios_cierre -  " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try
    End Function

End Module
