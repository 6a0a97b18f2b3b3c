Partial Module Module2_4

    ''' <summary>
    ''' Each of the four table steps has its own Try, so a failure in one is logged under its step
    ''' name and the later steps still run. The order is cierre, apertura, horario, the elim_tmp
    ''' cleanup, then autotest.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String) As Boolean
        Dim rs_varios_cierre_m4 As ADODB.Recordset
        Dim rs_varios_apertura_m4 As ADODB.Recordset
        Dim rs_varios_horario_m4 As ADODB.Recordset
        Dim rs_varios_autotest_m4 As ADODB.Recordset

        ' Every value is pasted into SQL text, so single quotes are doubled first. For example,
        ' a'b becomes a''b and is stored back as a'b.
        Dim cuenta_sql As String = Replace(cuenta_m4, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m4, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m4, "'", "''")
        Dim particion_sql As String = Replace(particion_m4, "'", "''")
        ' fecha_mon and hora_mon are read from outside this method. The closing time stored is
        ' whatever they hold at the call, not the current clock.
        Dim fecha_sql As String = Replace(fecha_mon, "'", "''")
        Dim hora_sql As String = Replace(hora_mon, "'", "''")

        Try
            Try
                rs_varios_cierre_m4 = New ADODB.Recordset
                ' The select only tests whether a row exists for this account and partition. The
                ' write itself goes through a separate dbs.Execute, not through the recordset.
                rs_varios_cierre_m4.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' When a row already exists, it gets cierre '1' and the new date and time but
                ' keeps its stored nom_cuenta and particion. Only a new row takes those two from
                ' the arguments.
                If Not rs_varios_cierre_m4.EOF Then
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_sql & "', hora = '" & hora_sql & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_sql & "','" & hora_sql & "')")
                End If
                ' The recordset is closed on the success path too, so it is already Nothing if the
                ' outer catch runs later. The State > 0 check skips Close on a recordset that
                ' never opened.
                If rs_varios_cierre_m4 IsNot Nothing Then
                    If rs_varios_cierre_m4.State > 0 Then rs_varios_cierre_m4.Close()
                    rs_varios_cierre_m4 = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the VB Err object so that no stale error number remains after
                ' the exception is handled here.
                Err.Clear()
                If rs_varios_cierre_m4 IsNot Nothing Then
                    If rs_varios_cierre_m4.State > 0 Then rs_varios_cierre_m4.Close()
                    rs_varios_cierre_m4 = Nothing
                End If
                ' The log text names the failing step, here cierre, plus the account and
                ' partition. Execution then carries on with the apertura step.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - cierre - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_varios_apertura_m4 = New ADODB.Recordset
                rs_varios_apertura_m4.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Only an existing apertura row is reset to '0'. No row is created when none
                ' exists.
                If Not rs_varios_apertura_m4.EOF Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If rs_varios_apertura_m4 IsNot Nothing Then
                    If rs_varios_apertura_m4.State > 0 Then rs_varios_apertura_m4.Close()
                    rs_varios_apertura_m4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_varios_apertura_m4 IsNot Nothing Then
                    If rs_varios_apertura_m4.State > 0 Then rs_varios_apertura_m4.Close()
                    rs_varios_apertura_m4 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_varios_horario_m4 = New ADODB.Recordset
                rs_varios_horario_m4.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs_varios_horario_m4.EOF Then
                    ' Both horario flags are set together, apertura '0' and cierre '1'. As with
                    ' apertura, a missing row is left missing.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If rs_varios_horario_m4 IsNot Nothing Then
                    If rs_varios_horario_m4.State > 0 Then rs_varios_horario_m4.Close()
                    rs_varios_horario_m4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_varios_horario_m4 IsNot Nothing Then
                    If rs_varios_horario_m4.State > 0 Then rs_varios_horario_m4.Close()
                    rs_varios_horario_m4 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - horario - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            ' elim_tmp sits outside any inner Try. If it throws, the outer catch logs the error
            ' and the autotest step is skipped.
            Call elim_tmp(cuenta_m4, num_part_m4, nom_cuenta_m4, particion_m4, "CINR", "RPCI", "")

            Try
                rs_varios_autotest_m4 = New ADODB.Recordset
                rs_varios_autotest_m4.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs_varios_autotest_m4.EOF Then
                    ' A null sincronico leaves autotest untouched. Only a value whose text is
                    ' exactly "False" counts as non-synchronous, so True or any other text is
                    ' skipped.
                    If Not IsDBNull(rs_varios_autotest_m4.Fields("sincronico").Value) Then
                        If rs_varios_autotest_m4.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting to UTC and back gives the same local time as Now. Unlike
                            ' cierre, the restart time comes from the current clock: at 9:05:09
                            ' pm, hor_ini is stored as 21:05:09 and fecha as dd/MM/yyyy. temp1 is
                            ' reset to '0'.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                ' The autotest recordset is released here whether or not the update ran, including
                ' when the row was missing or synchronous.
                If rs_varios_autotest_m4 IsNot Nothing Then
                    If rs_varios_autotest_m4.State > 0 Then rs_varios_autotest_m4.Close()
                    rs_varios_autotest_m4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_varios_autotest_m4 IsNot Nothing Then
                    If rs_varios_autotest_m4.State > 0 Then rs_varios_autotest_m4.Close()
                    rs_varios_autotest_m4 = Nothing
                End If
                ' The log text names the autotest step so it can be told apart from the other
                ' three blocks.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - autotest - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try
            Return True

        Catch ex As Exception
            ' This catch runs only for errors that escape the inner handlers. Examples are a
            ' failure in elim_tmp, or one in an inner catch's own Close or errors_log call. Any
            ' recordset still held is closed here.
            Err.Clear()
            If rs_varios_apertura_m4 IsNot Nothing Then
                If rs_varios_apertura_m4.State > 0 Then rs_varios_apertura_m4.Close()
                rs_varios_apertura_m4 = Nothing
            End If
            If rs_varios_cierre_m4 IsNot Nothing Then
                If rs_varios_cierre_m4.State > 0 Then rs_varios_cierre_m4.Close()
                rs_varios_cierre_m4 = Nothing
            End If
            If rs_varios_horario_m4 IsNot Nothing Then
                If rs_varios_horario_m4.State > 0 Then rs_varios_horario_m4.Close()
                rs_varios_horario_m4 = Nothing
            End If
            If rs_varios_autotest_m4 IsNot Nothing Then
                If rs_varios_autotest_m4.State > 0 Then rs_varios_autotest_m4.Close()
                rs_varios_autotest_m4 = Nothing
            End If
            ' This message has no step name, which shows that the error came from outside the four
            ' step blocks.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre -  " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
        End Try
    End Function

End Module
