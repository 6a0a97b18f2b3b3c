' Records that an account partition has closed by writing to several tables in turn through the
' shared connection dbs. varios_cierre upserts the cierre row stamped with fecha_mon and hora_mon,
' clears the apertura flag, sets horario to its closed state, calls elim_tmp with "CINR" and
' "RPCI", and then restarts autotest timing for rows whose sincronico reads "False". Each table
' step has its own Try, so a failure in one is logged through errors_log and the later steps still
' run. Only an exception outside those inner blocks reaches the outer Catch.
Partial Module Module2_2
    ''' <summary>
    ''' Returns True once every step has been attempted, even if some inner steps failed and were
    ''' logged. The outer Catch has no Return, so that path ends with the Boolean default, False.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String) As Boolean
        Dim rec_c, rec_a, rec_ho, rec_au As ADODB.Recordset
        ' Single quotes are doubled so the values can sit inside SQL string literals; for example
        ' O'Brien becomes O''Brien. The unescaped originals are kept for the log messages.
        Dim cuenta_q As String = Replace(cuenta_m2, "'", "''")
        Dim num_part_q As String = Replace(num_part_m2, "'", "''")
        Dim nom_cuenta_q As String = Replace(nom_cuenta_m2, "'", "''")
        Dim particion_q As String = Replace(particion_m2, "'", "''")
        Try
            Try
                rec_c = New ADODB.Recordset
                ' The query only checks whether a row exists.
                rec_c.Open("select cuenta_mst,num_part from cierre " & _
                           "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' EOF being False means a matching row exists, so it is updated in place rather
                ' than duplicated. Either branch leaves cierre set to '1' with the current
                ' fecha_mon and hora_mon.
                If rec_c.EOF = False Then
                    dbs.Execute("update cierre set cierre = '1', " & _
                                "fecha = '" & Replace(fecha_mon, "'", "''") & "', " & _
                                "hora = '" & Replace(hora_mon, "'", "''") & "' " & _
                                "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'")
                Else
                    ' Only a new row receives nom_cuenta and particion; the update branch leaves
                    ' those columns as they were.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) " & _
                                "values ('" & cuenta_q & "','" & num_part_q & "','1','" & nom_cuenta_q & "','" & particion_q & "','" & Replace(fecha_mon, "'", "''") & "','" & Replace(hora_mon, "'", "''") & "')")
                End If
                ' The success path releases the recordset here. The Catch repeats this because an
                ' exception from Open or Execute skips this block.
                If Not rec_c Is Nothing Then
                    If rec_c.State > 0 Then
                        rec_c.Close()
                    End If
                    rec_c = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object. The failure is only logged, and
                ' execution continues with the apertura step.
                Err.Clear()
                If Not rec_c Is Nothing Then
                    If rec_c.State > 0 Then
                        rec_c.Close()
                    End If
                    rec_c = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            Try
                rec_a = New ADODB.Recordset
                rec_a.Open("select cuenta_mst,num_part from apertura " & _
                           "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' No insert happens here, so an account without an apertura row stays without one;
                ' only existing rows are set to '0'.
                If rec_a.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' " & _
                                "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'")
                End If
                If Not rec_a Is Nothing Then
                    If rec_a.State > 0 Then
                        rec_a.Close()
                    End If
                    rec_a = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_a Is Nothing Then
                    If rec_a.State > 0 Then
                        rec_a.Close()
                    End If
                    rec_a = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            Try
                rec_ho = New ADODB.Recordset
                rec_ho.Open("select cuenta_mst,num_part from horario " & _
                            "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_ho.EOF = False Then
                    ' horario holds both flags, and both are set together so the row reads closed,
                    ' not open.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' " & _
                                "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'")
                End If
                If Not rec_ho Is Nothing Then
                    If rec_ho.State > 0 Then
                        rec_ho.Close()
                    End If
                    rec_ho = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_ho Is Nothing Then
                    If rec_ho.State > 0 Then
                        rec_ho.Close()
                    End If
                    rec_ho = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            ' This call is outside any inner Try. If it throws, the outer Catch runs and the
            ' autotest step is skipped.
            elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "CINR", "RPCI", "")
            Try
                rec_au = New ADODB.Recordset
                rec_au.Open("select * from autotest " & _
                         "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_au.EOF = False Then
                    ' The DBNull check comes before ToString. A null sincronico leaves the
                    ' autotest row untouched.
                    If IsDBNull(rec_au.Fields("sincronico").Value) = False Then
                        ' The comparison is on the string form. A Boolean field prints "False" in
                        ' .NET, but a value such as "0" or "false" would not match, and nothing
                        ' would be reset.
                        If rec_au.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting Now to UTC and back to local yields local time. The time
                            ' is written as HH:mm:ss and the date as dd/MM/yyyy. temp1 is reset to
                            ' '0' at the same moment.
                            dbs.Execute("update autotest set temp1 = '0', " & _
                                                            "hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', " & _
                                                            "fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' " & _
                                                            "where cuenta_mst = '" & cuenta_q & "' and num_part = '" & num_part_q & "'")
                        End If
                    End If
                End If
                If Not rec_au Is Nothing Then
                    If rec_au.State > 0 Then
                        rec_au.Close()
                    End If
                    rec_au = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not rec_au Is Nothing Then
                    If rec_au.State > 0 Then
                        rec_au.Close()
                    End If
                    rec_au = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - autotest - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            ' Reached after all four table steps and elim_tmp, whatever the inner steps logged.
            Return True
        Catch ex As Exception
            ' Any recordset still open when the exception hit is closed and released here. Each
            ' variable is checked against Nothing because the failure may occur before it was
            ' created.
            Err.Clear()
            If Not rec_a Is Nothing Then
                If rec_a.State > 0 Then
                    rec_a.Close()
                End If
                rec_a = Nothing
            End If
            If Not rec_c Is Nothing Then
                If rec_c.State > 0 Then
                    rec_c.Close()
                End If
                rec_c = Nothing
            End If
            If Not rec_ho Is Nothing Then
                If rec_ho.State > 0 Then
                    rec_ho.Close()
                End If
                rec_ho = Nothing
            End If
            If Not rec_au Is Nothing Then
                If rec_au.State > 0 Then
                    rec_au.Close()
                End If
                rec_au = Nothing
            End If
            ' The raw, unescaped account values go into the message so the log shows them as
            ' received.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre -  " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
    End Function
End Module
