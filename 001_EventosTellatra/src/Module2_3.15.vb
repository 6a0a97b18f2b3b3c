Partial Module Module2_3


    'pase de cierre
    Private Function varios_cierre(ByVal cuenta_m3 As String, ByVal num_part_m3 As String, ByVal nom_cuenta_m3 As String, ByVal particion_m3 As String) As Boolean
        Dim rs_cierre As ADODB.Recordset = Nothing 'tabla cierre
        Dim rs_apertura As ADODB.Recordset = Nothing 'tabla apertura
        Dim rs_horario As ADODB.Recordset = Nothing 'tabla horario
        Dim rs_autotest As ADODB.Recordset = Nothing
        ' Each value has its single quotes doubled so it can sit inside the quoted SQL literals
        ' below, e.g. a name a'b becomes a''b; the raw values are kept for the log messages.
        Dim cuenta_sql As String = Replace(cuenta_m3, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m3, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m3, "'", "''")
        Dim particion_sql As String = Replace(particion_m3, "'", "''")
        ' Each table step has its own Try, so a failure is logged with its step name and the later
        ' steps still run; this outer Try only catches what escapes those blocks.
        Try
            Try
                'iniica tabla cierre
                rs_cierre = New ADODB.Recordset
                ' The recordset is only read to test whether a row exists, and all writes go
                ' through dbs.Execute.
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' EOF is False when at least one row matches this account and partition; the row
                ' is then updated in place, otherwise a new row is inserted. nom_cuenta and
                ' particion are written only on insert, and an update leaves them unchanged.
                If rs_cierre.EOF = False Then
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' The recordset is closed only when State is above zero (open), then set to
                ' Nothing so the outer Catch does not try to close it again.
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy VB Err object so no error state carries into the
                ' next step.
                Err.Clear()
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  varios_cierre - cierre - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try
            Try
                'inicia tabla apertura
                rs_apertura = New ADODB.Recordset
                rs_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The apertura flag is cleared only if a row already exists; unlike cierre, no row
                ' is inserted when none is found.
                If rs_apertura.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  varios_cierre - apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try
            Try
                'inicia tabla horario
                rs_horario = New ADODB.Recordset
                rs_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_horario.EOF = False Then
                    ' Both schedule flags change in one statement, so apertura '0' and cierre '1'
                    ' are never left half-updated for a matched row.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs_horario Is Nothing Then
                    If rs_horario.State > 0 Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_horario Is Nothing Then
                    If rs_horario.State > 0 Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  varios_cierre - horario - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            ' This call sits outside any inner Try with the codes "CINR", "RPCI" and an empty
            ' string. If it throws, control jumps to the outer Catch and the autotest step is
            ' skipped.
            elim_tmp(cuenta_m3, num_part_m3, nom_cuenta_m3, particion_m3, "CINR", "RPCI", "")

            Try
                'actualizar el autotest
                rs_autotest = New ADODB.Recordset
                ' All columns are selected because the sincronico field is read below.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_autotest.EOF = False Then
                    ' A NULL sincronico leaves the row untouched. Only a value whose text is
                    ' exactly "False" resets the timer, so "True" or any other text also skips the
                    ' update.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Now.ToUniversalTime.ToLocalTime yields local time again. The formats
                            ' give 24-hour time and day-first dates, e.g. 9:05:07 pm becomes
                            ' "21:05:07", while temp1 is reset to '0'.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If Not rs_autotest Is Nothing Then
                    If rs_autotest.State > 0 Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_autotest Is Nothing Then
                    If rs_autotest.State > 0 Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  varios_cierre - autotest - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try
            Return True
        Catch ex As Exception
            ' Every recordset that is still not Nothing is closed here, checking State first as in
            ' the inner blocks.
            Err.Clear()
            If Not rs_apertura Is Nothing Then
                If rs_apertura.State > 0 Then
                    rs_apertura.Close()
                End If
                rs_apertura = Nothing
            End If
            If Not rs_cierre Is Nothing Then
                If rs_cierre.State > 0 Then
                    rs_cierre.Close()
                End If
                rs_cierre = Nothing
            End If
            If Not rs_horario Is Nothing Then
                If rs_horario.State > 0 Then
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If
            If Not rs_autotest Is Nothing Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            ' This log entry has no step name after varios_cierre, which sets apart errors that
            ' escaped the step blocks, such as one from elim_tmp.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 -  varios_cierre -  " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
        End Try
    End Function

End Module
