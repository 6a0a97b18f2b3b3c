' Sets the apertura, cierre and horario flags for one account partition, stamps the apertura row
' with fecha_mon and hora_mon, and archives that partition's temporales rows for three fixed
' codes. varios_apertura runs the table steps in order, then hands the codes to elim_tmp and
' finally rewrites the autotest row when sincronico reads "False". elim_tmp first has
' reg_lv1_tmp_id pass matching rows to hist_dat_id and deletes them only when it reports success,
' so rows are copied before removal. Every step uses the shared dbs connection, doubles single
' quotes in string inputs, and logs its own errors so later steps still run.
Partial Module Module2_1
    ''' <summary>
    ''' Each table step has its own Try, so a failure in one is logged through errors_log and the
    ''' next step still runs. The order is apertura, cierre, horario, temporales archiving, then
    ''' autotest.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m1 As String, ByVal num_part_m1 As String, ByVal nom_cuenta_m1 As String, ByVal particion_m1 As String) As Boolean
        ' The four recordsets are declared outside every Try so the outer Catch can close
        ' whichever one is still open.
        Dim rs_m, rs_m1, rs_m2, rs_m3 As ADODB.Recordset
        Try
            Try
                rs_m = New ADODB.Recordset
                ' Doubling each single quote keeps the value inside the SQL literal, so an input
                ' like a'b is sent as 'a''b'. The read-only open only tests whether a row exists;
                ' no field is read.
                rs_m.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' A matching row is updated in place and keeps its nom_cuenta and particion. With
                ' no row, an insert creates one and fills every column, including nom_cuenta and
                ' particion, which the update never touches.
                If rs_m.EOF = False Then
                    Try
                        ' fecha_mon and hora_mon are module-level values concatenated without
                        ' quote doubling, so they must already hold text the database accepts in a
                        ' literal.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the Visual Basic Err object that the Catch filled, so
                        ' it does not carry this exception past the handler.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - apertura - Update" & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    End Try
                Else
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & Replace(cuenta_m1, "'", "''") & "','" & Replace(num_part_m1, "'", "''") & "','1','" & Replace(nom_cuenta_m1, "'", "''") & "','" & Replace(particion_m1, "'", "''") & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - apertura - Insert into" & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    End Try
                End If
                ' Close is called only when State is above adStateClosed, because closing a
                ' recordset that is not open raises an error.
                If Not rs_m Is Nothing Then
                    If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                ' Open can throw before the recordset opens, so the State check also matters on
                ' this path.
                If Not rs_m Is Nothing Then
                    If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            Try
                rs_m1 = New ADODB.Recordset
                ' This step runs even when the apertura step failed, because that failure was
                ' caught above.
                rs_m1.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Only an existing cierre row is changed; when no row matches, nothing is
                ' inserted.
                If rs_m1.EOF = False Then
                    ' The update runs on dbs while rs_m1 is still open; the recordset is closed
                    ' only afterwards.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'")
                End If
                If Not rs_m1 Is Nothing Then
                    If rs_m1.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m1.Close()
                    End If
                    rs_m1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m1 Is Nothing Then
                    If rs_m1.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m1.Close()
                    End If
                    rs_m1 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - cierre - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            Try
                rs_m2 = New ADODB.Recordset
                rs_m2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_m2.EOF = False Then
                    ' Both flags change in one statement, so a horario row always ends with
                    ' apertura '1' and cierre '0' together.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'")
                End If
                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m2.Close()
                    End If
                    rs_m2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m2 Is Nothing Then
                    If rs_m2.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m2.Close()
                    End If
                    rs_m2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - horario - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            ' No Try wraps this call because elim_tmp catches and logs its own errors. The
            ' arguments follow elim_tmp's order, with nom_cuenta before particion.
            elim_tmp(cuenta_m1, num_part_m1, nom_cuenta_m1, particion_m1, "APNR", "RPAP", "CINB")
            Try
                rs_m3 = New ADODB.Recordset
                ' All columns are selected because sincronico is read below.
                rs_m3.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_m3.EOF = False Then
                    ' A null sincronico leaves the autotest row unchanged.
                    If Not IsDBNull(rs_m3.Fields("sincronico").Value) Then
                        ' The test compares text. A Boolean false field converts to "False" and
                        ' triggers the update; True, or any other text, leaves the row alone.
                        If rs_m3.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting Now to UTC and back gives local time again. The formats
                            ' give a 24-hour time, so 3:05:09 PM becomes "15:05:09", and a
                            ' day-month-year date.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'")
                        End If
                    End If
                End If
                If Not rs_m3 Is Nothing Then
                    If rs_m3.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m3.Close()
                    End If
                    rs_m3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m3 Is Nothing Then
                    If rs_m3.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m3.Close()
                    End If
                    rs_m3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - autotest")
            End Try
        Catch ex As Exception
            ' Cleanup repeats for all four recordsets because any of them may still be open when
            ' an exception reaches this level.
            Err.Clear()
            If Not rs_m Is Nothing Then
                If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_m.Close()
                End If
                rs_m = Nothing
            End If
            If Not rs_m1 Is Nothing Then
                If rs_m1.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_m1.Close()
                End If
                rs_m1 = Nothing
            End If
            If Not rs_m2 Is Nothing Then
                If rs_m2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_m2.Close()
                End If
                rs_m2 = Nothing
            End If
            If Not rs_m3 Is Nothing Then
                If rs_m3.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_m3.Close()
                End If
                rs_m3 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
    End Function
    ''' <summary>
    ''' Passes every temporales row for the account and partition whose code matches one of up to
    ''' three codes to hist_dat_id. Returns True if at least one row was passed and no code's
    ''' query or copy failed, which is what lets elim_tmp delete.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m1 As String, ByVal num_part_m1 As String, ByVal particion_m1 As String, ByVal nom_cuenta_m1 As String, ByVal codigo1_m1 As String, ByVal codigo2_m1 As String, ByVal codigo3_m1 As String) As Boolean
        Dim reg As Boolean = False
        Dim rs_m As ADODB.Recordset
        ' Set when any per-code block catches an exception.
        Dim fallo_tmp_m1 As Boolean = False
        Try
            Try
                rs_m = New ADODB.Recordset
                ' Code 1 is always queried, even when it is an empty string; codes 2 and 3 are
                ' skipped when empty.
                rs_m.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "' and codigo = '" & Replace(codigo1_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs_m.EOF = False
                    ' Only the exact text "English" selects the English literal; any other idioma
                    ' value sends the Spanish one. That literal at index 10 is the only part of
                    ' the array that changes.
                    If idioma = "English" Then
                        ' The array has fourteen slots in a fixed order: account, partition
                        ' number, code, type, priority, description, account name, partition,
                        ' time, date, the system literal, receptor, line, and a final Nothing.
                        hist_dat_id(New String() _
                            {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                             rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                             rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                             rs_m.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id(New String() _
                            {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                             rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                             rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                             rs_m.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Set per row, so it stays False when no query returns a row.
                    reg = True
                    ' Without MoveNext the loop would never reach EOF.
                    rs_m.MoveNext()
                End While
                If Not rs_m Is Nothing Then
                    If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_m Is Nothing Then
                    If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs_m.Close()
                    End If
                    rs_m = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                ' Rows already passed before the failure stay passed. The flag only stops elim_tmp
                ' from deleting them.
                fallo_tmp_m1 = True
            End Try
            ' When code 2 is empty this block is skipped entirely, which counts as neither a row
            ' found nor a failure.
            If codigo2_m1 <> "" Then
                Try
                    rs_m = New ADODB.Recordset
                    rs_m.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "' and codigo = '" & Replace(codigo2_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_m.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() _
                                {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                                 rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                                 rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                                 rs_m.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() _
                                {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                                 rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                                 rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                                 rs_m.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg = True
                        rs_m.MoveNext()
                    End While
                    If Not rs_m Is Nothing Then
                        If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs_m.Close()
                        End If
                        rs_m = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m Is Nothing Then
                        If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs_m.Close()
                        End If
                        rs_m = Nothing
                    End If
                    ' Each code has its own Try. A failure on one code is logged, and the result is
                    ' set to False at the end so that elim_tmp deletes nothing.
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    fallo_tmp_m1 = True
                End Try
            End If
            ' Code 3 follows the same rule: empty means skipped with no effect on the result.
            If codigo3_m1 <> "" Then
                Try
                    rs_m = New ADODB.Recordset
                    rs_m.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "' and codigo = '" & Replace(codigo3_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_m.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() _
                                {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                                 rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                                 rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                                 rs_m.Fields("fecha").Value.ToString, "Automatic Registration System", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() _
                                {rs_m.Fields("cuenta_mst").Value.ToString, rs_m.Fields("num_part").Value.ToString, rs_m.Fields("codigo").Value.ToString, _
                                 rs_m.Fields("tipo").Value.ToString, rs_m.Fields("prioridad").Value.ToString, rs_m.Fields("descripcion").Value.ToString, _
                                 rs_m.Fields("nom_cuenta").Value.ToString, rs_m.Fields("particion").Value.ToString, rs_m.Fields("hora").Value.ToString, _
                                 rs_m.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_m.Fields("receptor").Value.ToString, rs_m.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg = True
                        rs_m.MoveNext()
                    End While
                    If Not rs_m Is Nothing Then
                        If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs_m.Close()
                        End If
                        rs_m = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m Is Nothing Then
                        If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs_m.Close()
                        End If
                        rs_m = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    fallo_tmp_m1 = True
                End Try
            End If
        Catch ex As Exception
            Err.Clear()
            If Not rs_m Is Nothing Then
                If rs_m.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_m.Close()
                End If
                rs_m = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
        ' Example: code 1 returns two rows, so reg is True, but the code 2 query throws.
        ' fallo_tmp_m1 then turns the result False. elim_tmp deletes nothing, both rows remain in
        ' temporales, and a later call passes them to hist_dat_id again.
        If fallo_tmp_m1 Then reg = False
        Return reg
    End Function
    ''' <summary>
    ''' Copies and then deletes the temporales rows for one account, partition number and up to
    ''' three codes. The delete runs only when reg_lv1_tmp_id returns True.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m1 As String, ByVal num_part_elim_tmp_m1 As String, ByVal nom_cuenta_elim_tmp_m1 As String, ByVal particion_elim_tmp_m1 As String, _
                              ByVal codigo1_elim_tmp_m1 As String, ByVal codigo2_elim_tmp_m1 As String, ByVal codigo3_elim_tmp_m1 As String) As Boolean
        Try
            ' reg_lv1_tmp_id takes particion before nom_cuenta, the reverse of this function's own
            ' parameters, so the two are swapped here on purpose.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m1, num_part_elim_tmp_m1, particion_elim_tmp_m1, nom_cuenta_elim_tmp_m1, codigo1_elim_tmp_m1, codigo2_elim_tmp_m1, codigo3_elim_tmp_m1) = True Then
                ' SQL evaluates AND before OR, so the condition is three groups, each matching
                ' account, partition number and one code. For codes "APNR", "RPAP" and "CINB",
                ' rows of the same account and partition with any of those codes are removed.
                dbs.Execute("delete from temporales where cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m1, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m1, "'", "''") & "' and codigo = '" & Replace(codigo1_elim_tmp_m1, "'", "''") & "' or cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m1, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m1, "'", "''") & "' and codigo = '" & Replace(codigo2_elim_tmp_m1, "'", "''") & "' or cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m1, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m1, "'", "''") & "' and codigo = '" & Replace(codigo3_elim_tmp_m1, "'", "''") & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' A failure is reported twice: a short entry naming the first code goes to
            ' eventlog_control, and the full context goes to errors_log.
            eventlog_control.WriteEntry(" Module2.1 - elim_tmp " & codigo1_elim_tmp_m1)
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - - elim_tmp - " & cuenta_mst_elim_tmp_m1 & " - " & nom_cuenta_elim_tmp_m1 & " num_part: " & num_part_elim_tmp_m1 & " codigo: " & codigo1_elim_tmp_m1 & " particion:" & particion_elim_tmp_m1)
        End Try
    End Function
End Module
