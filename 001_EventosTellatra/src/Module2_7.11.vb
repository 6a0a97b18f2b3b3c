Partial Module Module2_7
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a single-quoted SQL literal; for
    ''' example, O'Brien becomes O''Brien. Every account, partition, name and code placed in the SQL
    ''' strings in this module goes through it, but fecha_mon and hora_mon do not.
    ''' </summary>
    Private Function sql_texto(valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Runs five steps in a fixed order: apertura row, cierre flag, horario flags, pending-event
    ''' transfer, then autotest restart. Each database step has its own Try, so a failure is logged
    ''' with the account, name and partition and the later steps still run. The return value is
    ''' never assigned, so callers get the default False.
    ''' </summary>
    Private Function varios_apertura(cuenta_m7 As String, num_part_m7 As String, nom_cuenta_m7 As String, particion_m7 As String) As Boolean

        ' One recordset per step, all declared up front so the outer Catch can close whichever are
        ' still open.
        Dim rs_m24, rs_m25, rs_m26, rs_m27 As ADODB.Recordset

        Try
            Try
                rs_m24 = New ADODB.Recordset
                ' The recordset is only used to test whether a row exists for this account and
                ' num_part. The actual write goes through dbs.Execute, not through the recordset's
                ' cursor.
                rs_m24.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' A row that already exists is updated in place. Otherwise a new row is inserted,
                ' so each account and num_part pair ends up with apertura = '1' either way.
                If rs_m24.EOF = False Then
                    Try
                        ' fecha_mon and hora_mon are shared values read as they stand at call
                        ' time. The update and the insert stamp the same pair.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - apertura - Update" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    End Try
                Else
                    Try
                        ' Only the insert path stores nom_cuenta and particion. An existing row
                        ' keeps the name and partition it was created with.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_texto(cuenta_m7) & "','" & sql_texto(num_part_m7) & "','1','" & sql_texto(nom_cuenta_m7) & "','" & sql_texto(particion_m7) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - apertura - Insert into" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    End Try
                End If
                ' Close is called only while State is nonzero, because an ADODB recordset that is
                ' not open cannot be closed. The reference is then dropped so the outer Catch
                ' skips it.
                If Not rs_m24 Is Nothing Then
                    If rs_m24.State > 0 Then
                        rs_m24.Close()
                    End If
                    rs_m24 = Nothing
                End If
            Catch ex As Exception
                ' Reached when the select itself fails. The update and insert failures are caught
                ' and logged inside, so they never arrive here.
                Err.Clear()
                If Not rs_m24 Is Nothing Then
                    If rs_m24.State > 0 Then
                        rs_m24.Close()
                    End If
                    rs_m24 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            Try
                rs_m25 = New ADODB.Recordset
                ' Same existence test as for apertura, this time against cierre.
                rs_m25.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_m25.EOF = False Then
                    ' Resets the cierre flag only when a row exists. Unlike apertura, no row is
                    ' inserted here, so an account with no cierre row is left without one.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'")
                End If
                If Not rs_m25 Is Nothing Then
                    If rs_m25.State > 0 Then
                        rs_m25.Close()
                    End If
                    rs_m25 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m25 Is Nothing Then
                    If rs_m25.State > 0 Then
                        rs_m25.Close()
                    End If
                    rs_m25 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - cierre - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            Try
                rs_m26 = New ADODB.Recordset
                ' Looks for the account's schedule row in horario.
                rs_m26.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_m26.EOF = False Then
                    ' Sets both flags in one statement, marking the schedule open and not closed.
                    ' As with cierre, a missing row is not created.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'")
                End If
                If Not rs_m26 Is Nothing Then
                    If rs_m26.State > 0 Then
                        rs_m26.Close()
                    End If
                    rs_m26 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m26 Is Nothing Then
                    If rs_m26.State > 0 Then
                        rs_m26.Close()
                    End If
                    rs_m26 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - horario - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            ' Passes the three event codes to elim_tmp, which copies matching temporales rows
            ' through reg_lv1_tmp_id and then deletes them. Failures inside elim_tmp are handled
            ' there and do not stop the autotest step.
            elim_tmp(cuenta_m7, num_part_m7, nom_cuenta_m7, particion_m7, "APNR", "RPAP", "CINB")

            Try
                rs_m27 = New ADODB.Recordset
                ' The self-test row for this account and num_part decides whether the timer is
                ' restarted.
                rs_m27.Open("select * from autotest where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_m27.EOF = False Then
                    ' A null sincronico skips the restart entirely, avoiding ToString on DBNull.
                    If Not IsDBNull(rs_m27.Fields("sincronico").Value) Then
                        ' ADODB returns a boolean field as a .NET Boolean, whose ToString is
                        ' "False" or "True". Only the "False" case restarts the timer; for "True"
                        ' the autotest row is left untouched.
                        If rs_m27.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the timer by zeroing temp1 and stamping the current local
                            ' time and date. For example, at 14:05:09 hor_ini becomes '14:05:09'.
                            ' The date is written day first as dd/MM/yyyy, and both are stored as
                            ' text.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto(cuenta_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "'")
                        End If
                    End If
                End If
                If Not rs_m27 Is Nothing Then
                    If rs_m27.State > 0 Then
                        rs_m27.Close()
                    End If
                    rs_m27 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m27 Is Nothing Then
                    If rs_m27.State > 0 Then
                        rs_m27.Close()
                    End If
                    rs_m27 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Last-resort handler: closes every recordset that is still referenced. A recordset
            ' already closed and set to Nothing by its own step is skipped.
            Err.Clear()
            If Not rs_m24 Is Nothing Then
                If rs_m24.State > 0 Then
                    rs_m24.Close()
                End If
                rs_m24 = Nothing
            End If

            If Not rs_m25 Is Nothing Then
                If rs_m25.State > 0 Then
                    rs_m25.Close()
                End If
                rs_m25 = Nothing
            End If

            If Not rs_m26 Is Nothing Then
                If rs_m26.State > 0 Then
                    rs_m26.Close()
                End If
                rs_m26 = Nothing
            End If

            If Not rs_m27 Is Nothing Then
                If rs_m27.State > 0 Then
                    rs_m27.Close()
                End If
                rs_m27 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
        End Try
    End Function

    ''' <summary>
    ''' Finds the temporales rows for the account and num_part whose codigo equals each given code
    ''' and hands each row to hist_dat_id. Each row becomes a 14-item array: twelve of its columns,
    ''' a fixed registration label in the tenth slot, and Nothing last. Returns True when at least
    ''' one row was handed over for any of the three codes and no code's query or hand-over failed.
    ''' </summary>
    Private Function reg_lv1_tmp_id(cuenta_mst_m7 As String, num_part_m7 As String, particion_m7 As String, nom_cuenta_m7 As String, codigo1_m7 As String, codigo2_m7 As String, codigo3_m7 As String) As Boolean

        Dim rs_m28 As ADODB.Recordset
        Dim fallo_tmp_m7 As Boolean = False
        ' Starts at False so that, when no row matches or every query fails before a row is read,
        ' the caller sees False.
        reg_lv1_tmp_id = False

        Try
            Try
                rs_m28 = New ADODB.Recordset
                ' The first code is always queried, even when it is empty.
                rs_m28.Open("select * from temporales where cuenta_mst = '" & sql_texto(cuenta_mst_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "' and codigo = '" & sql_texto(codigo1_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Walks every matching row, so duplicates with the same code are all sent to
                ' hist_dat_id one by one.
                While rs_m28.EOF = False
                    ' Only the exact string "English" selects the English label. Any other idioma
                    ' value, including empty, gets the Spanish one.
                    If idioma = "English" Then
                        hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Set inside the loop, so the result becomes True only after hist_dat_id has
                    ' been called for a row without throwing.
                    reg_lv1_tmp_id = True
                    rs_m28.MoveNext()
                End While
                ' The recordset is reused for the next code, so it is closed and released before
                ' being reopened.
                If Not rs_m28 Is Nothing Then
                    If rs_m28.State > 0 Then
                        rs_m28.Close()
                    End If
                    rs_m28 = Nothing
                End If
            Catch ex As Exception
                ' A failure on the first code is logged, and the second and third codes are still
                ' tried. The result is then set to False at the end.
                Err.Clear()
                If Not rs_m28 Is Nothing Then
                    If rs_m28.State > 0 Then
                        rs_m28.Close()
                    End If
                    rs_m28 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                fallo_tmp_m7 = True
            End Try
            ' The second and third codes are optional. An empty string skips that query
            ' completely.
            If codigo2_m7 <> "" Then
                Try
                    rs_m28 = New ADODB.Recordset
                    rs_m28.Open("select * from temporales where cuenta_mst = '" & sql_texto(cuenta_mst_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "' and codigo = '" & sql_texto(codigo2_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While rs_m28.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_m28.MoveNext()
                    End While
                    If Not rs_m28 Is Nothing Then
                        If rs_m28.State > 0 Then
                            rs_m28.Close()
                        End If
                        rs_m28 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m28 Is Nothing Then
                        If rs_m28.State > 0 Then
                            rs_m28.Close()
                        End If
                        rs_m28 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    fallo_tmp_m7 = True
                End Try
            End If
            ' Same handling as the second code, applied to the third code.
            If codigo3_m7 <> "" Then
                Try
                    rs_m28 = New ADODB.Recordset
                    rs_m28.Open("select * from temporales where cuenta_mst = '" & sql_texto(cuenta_mst_m7) & "' and num_part = '" & sql_texto(num_part_m7) & "' and codigo = '" & sql_texto(codigo3_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While rs_m28.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs_m28.Fields("cuenta_mst").Value.ToString, rs_m28.Fields("num_part").Value.ToString, rs_m28.Fields("codigo").Value.ToString, rs_m28.Fields("tipo").Value.ToString, rs_m28.Fields("prioridad").Value.ToString, rs_m28.Fields("descripcion").Value.ToString, rs_m28.Fields("nom_cuenta").Value.ToString, rs_m28.Fields("particion").Value.ToString, rs_m28.Fields("hora").Value.ToString, rs_m28.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m28.Fields("receptor").Value.ToString, rs_m28.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_m28.MoveNext()
                    End While
                    If Not rs_m28 Is Nothing Then
                        If rs_m28.State > 0 Then
                            rs_m28.Close()
                        End If
                        rs_m28 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m28 Is Nothing Then
                        If rs_m28.State > 0 Then
                            rs_m28.Close()
                        End If
                        rs_m28 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    fallo_tmp_m7 = True
                End Try
            End If
        Catch ex As Exception
            ' Catches anything outside the per-code handlers and closes the shared recordset if it
            ' is still open.
            Err.Clear()
            If Not rs_m28 Is Nothing Then
                If rs_m28.State > 0 Then
                    rs_m28.Close()
                End If
                rs_m28 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
        End Try
        If fallo_tmp_m7 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Copies the pending events first and deletes them only afterwards, so the rows are read by
    ''' reg_lv1_tmp_id before they are removed. The return value is never assigned.
    ''' </summary>
    Private Function elim_tmp(cuenta_mst_elim_tmp_m7 As String, num_part_elim_tmp_m7 As String, nom_cuenta_elim_tmp_m7 As String, particion_elim_tmp_m7 As String, codigo1_elim_tmp_m7 As String, codigo2_elim_tmp_m7 As String, codigo3_elim_tmp_m7 As String) As Boolean
        Try
            ' The delete runs only when reg_lv1_tmp_id reports at least one row handed over and no
            ' failure. When nothing matched, or a code failed, temporales is not touched.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m7, num_part_elim_tmp_m7, particion_elim_tmp_m7, nom_cuenta_elim_tmp_m7, codigo1_elim_tmp_m7, codigo2_elim_tmp_m7, codigo3_elim_tmp_m7) = True Then
                ' SQL evaluates AND before OR, so this removes the rows for this account and
                ' num_part whose codigo equals any of the three codes. The empty second and third
                ' codes are still written into the statement.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_texto(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & sql_texto(num_part_elim_tmp_m7) & "' and codigo = '" & sql_texto(codigo1_elim_tmp_m7) & "' or cuenta_mst = '" & sql_texto(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & sql_texto(num_part_elim_tmp_m7) & "' and codigo = '" & sql_texto(codigo2_elim_tmp_m7) & "' or cuenta_mst = '" & sql_texto(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & sql_texto(num_part_elim_tmp_m7) & "' and codigo = '" & sql_texto(codigo3_elim_tmp_m7) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' Besides the error log, writes the first code to the Windows event log through
            ' eventlog_control.
            eventlog_control.WriteEntry(" Module2.7 - elim_tmp " & codigo1_elim_tmp_m7)
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - - elim_tmp - " & cuenta_mst_elim_tmp_m7 & " - " & nom_cuenta_elim_tmp_m7 & " num_part: " & num_part_elim_tmp_m7 & " codigo: " & codigo1_elim_tmp_m7 & " particion:" & particion_elim_tmp_m7)
        End Try
    End Function

End Module
