' Records the closing of an account partition across several tables reached through the shared
' connection `dbs`, using the module-level `fecha_mon` and `hora_mon` as the closing timestamp.
' The `cierre` row is set to closed, or created if it is missing. The open flags in `apertura` and
' `horario` are cleared, `elim_tmp` is called with the closing codes, and then the `autotest`
' timer is restarted. Each table step has its own Try, so a failure there is logged through
' `errors_log` and the following steps still run. Only an exception outside those inner blocks
' reaches the outer handler.
Partial Module Module2_3

    Private Function varios_cierre(cuenta_m3 As String, num_part_m3 As String, nom_cuenta_m3 As String, particion_m3 As String) As Boolean

        Dim rst_t As ADODB.Recordset
        Dim rst_u As ADODB.Recordset
        Dim rst_v As ADODB.Recordset
        Dim rst_w As ADODB.Recordset
        ' Single quotes are doubled because each value is spliced into a quoted SQL literal; for
        ' example, `O'Brien` becomes `O''Brien`.
        Dim cuenta_sql As String = Replace(cuenta_m3, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m3, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m3, "'", "''")
        Dim particion_sql As String = Replace(particion_m3, "'", "''")
        ' The `cierre` row takes its date and time from these module-level values, while
        ' `autotest` below uses the current clock.
        Dim fecha_sql As String = Replace(fecha_mon, "'", "''")
        Dim hora_sql As String = Replace(hora_mon, "'", "''")
        Try
            Try
                rst_t = New ADODB.Recordset
                ' The query is read-only and only tests whether the row exists; EOF straight after
                ' opening means no row matched.
                rst_t.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_t.EOF Then
                    ' For an existing row, only the flag and the timestamp change, and the stored
                    ' `nom_cuenta` and `particion` are kept.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_sql & "', hora = '" & hora_sql & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    ' A new row carries all seven columns, so the name and partition passed in are
                    ' stored only on first closing.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_sql & "','" & hora_sql & "')")
                End If
                If Not rst_t Is Nothing Then
                    ' `State` is 0 when the recordset is closed, so `Close` is only called on a
                    ' recordset that actually opened.
                    If rst_t.State > 0 Then
                        rst_t.Close()
                    End If
                    rst_t = Nothing
                End If

            Catch ex4 As Exception
                ' The legacy `Err` object is reset and the recordset is released. The failure is
                ' logged with `cierre` in its context, and the `apertura` step still runs.
                Err.Clear()
                If Not rst_t Is Nothing Then
                    If rst_t.State > 0 Then
                        rst_t.Close()
                    End If
                    rst_t = Nothing
                End If
                errors_log(ex4.Message, "Servicio Eventos - Module2.3 - " & "" & " varios_cierre - cierre - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try


            Try
                rst_u = New ADODB.Recordset
                ' `apertura` is only updated and never inserted, so an account with no row there
                ' is left without one.
                rst_u.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_u.EOF Then
                    ' The flag is cleared to `'0'`, which mirrors the `'1'` written to `cierre`.
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rst_u Is Nothing Then
                    If rst_u.State > 0 Then
                        rst_u.Close()
                    End If
                    rst_u = Nothing
                End If


            Catch ex4 As Exception
                Err.Clear()
                If Not rst_u Is Nothing Then
                    If rst_u.State > 0 Then
                        rst_u.Close()
                    End If
                    rst_u = Nothing
                End If
                errors_log(ex4.Message, "Servicio Eventos - Module2.3 - " & "" & " varios_cierre - apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            Try
                rst_v = New ADODB.Recordset
                rst_v.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_v.EOF Then
                    ' Both flags are changed in one statement so that `horario` shows the
                    ' partition as closed and not open.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rst_v Is Nothing Then
                    If rst_v.State > 0 Then
                        rst_v.Close()
                    End If
                    rst_v = Nothing
                End If

            Catch ex4 As Exception
                Err.Clear()
                If Not rst_v Is Nothing Then
                    If rst_v.State > 0 Then
                        rst_v.Close()
                    End If
                    rst_v = Nothing
                End If
                ' The log context names the table (`horario`) so a failure can be told apart from
                ' the other steps.
                errors_log(ex4.Message, "Servicio Eventos - Module2.3 - " & "" & " varios_cierre - horario - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            ' This call sits outside any inner Try. If it throws, control jumps to the outer
            ' Catch, the `autotest` step is skipped, and the function returns False.
            elim_tmp(cuenta_m3, num_part_m3, nom_cuenta_m3, particion_m3, "CINR", "RPCI", "")

            Try
                rst_w = New ADODB.Recordset
                rst_w.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_w.EOF Then
                    ' A null `sincronico` skips the reset. The test is a case-sensitive text
                    ' match, so only a value whose string form is exactly `False` restarts the
                    ' timer.
                    If Not IsDBNull(rst_w.Fields("sincronico").Value) Then
                        If rst_w.Fields("sincronico").Value.ToString = "False" Then
                            ' The UTC round trip yields local time again. `hor_ini` is written in
                            ' 24-hour form, so 2:05:09 PM becomes `14:05:09`, and `fecha` is
                            ' written day first.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")

                        End If
                    End If
                End If
                If Not rst_w Is Nothing Then
                    If rst_w.State > 0 Then
                        rst_w.Close()
                    End If
                    rst_w = Nothing
                End If

            Catch ex4 As Exception
                Err.Clear()
                If Not rst_w Is Nothing Then
                    If rst_w.State > 0 Then
                        rst_w.Close()
                    End If
                    rst_w = Nothing
                End If
                errors_log(ex4.Message, "Servicio Eventos - Module2.3 - " & "" & " varios_cierre - autotest - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try
            ' True is returned even when inner steps have logged errors; it only means that
            ' control got past `elim_tmp`.
            Return True

        Catch ex As Exception
            ' This handler closes any recordset still open, in any order, and logs the error. It
            ' has no Return, so the function yields its default value, False.
            Err.Clear()
            If Not rst_u Is Nothing Then
                If rst_u.State > 0 Then
                    rst_u.Close()
                End If
                rst_u = Nothing
            End If
            If Not rst_t Is Nothing Then
                If rst_t.State > 0 Then
                    rst_t.Close()
                End If
                rst_t = Nothing
            End If
            If Not rst_v Is Nothing Then
                If rst_v.State > 0 Then
                    rst_v.Close()
                End If
                rst_v = Nothing
            End If
            If Not rst_w Is Nothing Then
                If rst_w.State > 0 Then
                    rst_w.Close()
                End If
                rst_w = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.3 - " & "" & " varios_cierre -  " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
        End Try
    End Function
End Module
