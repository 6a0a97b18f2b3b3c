' Handles an opening event for one account partition by updating several status tables and moving
' pending temporary events into history, building each SQL statement as text over the shared
' connection dbs. varios_apertura drives the sequence: it upserts the apertura row, clears the
' cierre flag, marks horario as open, calls elim_tmp for the codes APNR, RPAP and CINB, and then
' resets autotest timing when the row's sincronico field reads False. elim_tmp asks reg_lv1_tmp_id
' to copy matching temporales rows to history through hist_dat_id, and deletes those rows only
' when the copy reports success. Each step catches its own failure and logs it to errors_log
' instead of throwing to the caller.
Partial Module Module2_9
    ''' <summary>
    ''' Doubles every single quote so that a value can sit inside a quoted SQL literal; for example
    ''' O'Neil becomes O''Neil, and the literal then ends only at its real closing quote.
    ''' </summary>
    Private Function sql_esc_m9(ByVal valor_m9 As String) As String
        Return Replace(valor_m9, "'", "''")
    End Function

    ''' <summary>
    ''' Runs five steps in a fixed order, each inside its own Try, so a failed apertura write does
    ''' not stop the cierre, horario, temporales or autotest steps that follow. fecha_mon and
    ''' hora_mon are module-level values, read as they are when this runs.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m9 As String, ByVal num_part_m9 As String, ByVal nom_cuenta_m9 As String, ByVal particion_m9 As String) As Boolean
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        Dim rs2 As ADODB.Recordset
        Dim rs3 As ADODB.Recordset
        Try
            Try
                rs = New ADODB.Recordset
                ' The select only tests whether a row exists for this account and partition;
                ' nothing is edited through the recordset, and the write that follows is a
                ' separate statement.
                rs.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' An existing row is flagged open and stamped with fecha_mon and hora_mon. When
                ' there is no row, one is inserted that also carries the name and partition, which
                ' the update branch never changes.
                If rs.EOF = False Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'")
                    Catch ex As Exception
                        ' Resets the legacy Err object so that the number from this failure does
                        ' not linger for later code that checks Err.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - apertura - Update" & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    End Try
                Else
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_esc_m9(cuenta_m9) & "','" & sql_esc_m9(num_part_m9) & "','1','" & sql_esc_m9(nom_cuenta_m9) & "','" & sql_esc_m9(particion_m9) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - apertura - Insert into" & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    End Try
                End If
                ' Closes only when State is nonzero, because ADO reports a closed recordset as 0
                ' and closing it again raises an error. The same guard is repeated in each catch,
                ' so a recordset opened before a failure is still released.
                If rs Is Nothing = False Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex As Exception
                ' Reached when the select itself fails; the inner catches around the update and
                ' insert keep a write failure from getting here.
                Err.Clear()
                If rs Is Nothing = False Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            Try
                rs1 = New ADODB.Recordset
                rs1.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Only an existing cierre row is reset to '0'; unlike apertura, no row is created
                ' when none exists.
                If rs1.EOF = False Then
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'")
                End If
                If rs1 Is Nothing = False Then
                    If rs1.State > 0 Then
                        rs1.Close()
                    End If
                    rs1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs1 Is Nothing = False Then
                    If rs1.State > 0 Then
                        rs1.Close()
                    End If
                    rs1 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - cierre - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            Try
                rs2 = New ADODB.Recordset
                rs2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Both flags are written in one statement, and again only to a row that already
                ' exists.
                If rs2.EOF = False Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'")
                End If
                If rs2 Is Nothing = False Then
                    If rs2.State > 0 Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs2 Is Nothing = False Then
                    If rs2.State > 0 Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - horario - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            ' Moves pending temporales rows with codes APNR, RPAP or CINB for this account and
            ' partition into history, then deletes them. The result is ignored here, and elim_tmp
            ' handles its own errors.
            elim_tmp(cuenta_m9, num_part_m9, nom_cuenta_m9, particion_m9, "APNR", "RPAP", "CINB")
            Try
                rs3 = New ADODB.Recordset
                ' Selects every column because the sincronico field is read below.
                rs3.Open("select * from autotest where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs3.EOF = False Then
                    ' A NULL sincronico skips the reset. So does any value whose text is not
                    ' exactly False; a Boolean False converts to that text.
                    If IsDBNull(rs3.Fields("sincronico").Value) = False Then
                        If rs3.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting to UTC and back yields the local clock time. hor_ini gets
                            ' it as 24-hour HH:mm:ss, for example 14:05:09, and fecha gets the
                            ' date as dd/MM/yyyy.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_esc_m9(cuenta_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "'")
                        End If
                    End If
                End If
                If rs3 Is Nothing = False Then
                    If rs3.State > 0 Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs3 Is Nothing = False Then
                    If rs3.State > 0 Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - autotest")
            End Try
        Catch ex As Exception
            ' Reached only by failures outside the step-level catches; it releases whichever of
            ' the four recordsets is still open.
            Err.Clear()
            If rs Is Nothing = False Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If rs1 Is Nothing = False Then
                If rs1.State > 0 Then
                    rs1.Close()
                End If
                rs1 = Nothing
            End If
            If rs2 Is Nothing = False Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            If rs3 Is Nothing = False Then
                If rs3.State > 0 Then
                    rs3.Close()
                End If
                rs3 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
        End Try
    End Function

    ''' <summary>
    ''' Copies every temporales row matching the account, partition and each given code into
    ''' history. Returns True if at least one row has been passed to hist_dat_id and no lookup or
    ''' copy failed. particion comes before nom_cuenta here, which is the reverse of elim_tmp's
    ''' order.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m9 As String, ByVal num_part_m9 As String, ByVal particion_m9 As String, ByVal nom_cuenta_m9 As String, ByVal codigo1_m9 As String, ByVal codigo2_m9 As String, ByVal codigo3_m9 As String) As Boolean
        ' Stays False when no row matches any code, and is set back to False when any lookup or
        ' copy fails.
        reg_lv1_tmp_id = False
        Dim rs As ADODB.Recordset
        ' Marks that a lookup or copy failed in any of the three code steps. It is never cleared
        ' once set, so a single failure decides the final result.
        Dim fallo_tmp_m9 As Boolean = False
        Try
            Try
                rs = New ADODB.Recordset
                ' codigo1 is always queried, even when empty; codes 2 and 3 are skipped below when
                ' they are empty.
                rs.Open("select * from temporales where cuenta_mst = '" & sql_esc_m9(cuenta_mst_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "' and codigo = '" & sql_esc_m9(codigo1_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                Do While rs.EOF = False
                    ' The source label depends only on idioma: exactly "English" gives the English
                    ' text, and any other value gives the Spanish one. The 14 items are the ten
                    ' row fields in order, then the label, receptor, linea and Nothing.
                    If idioma = "English" Then
                        hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' This is set per row; any failure sets it back to False at the end.
                    reg_lv1_tmp_id = True
                    ' An exception from hist_dat_id leaves the loop at once and lands in the catch
                    ' below, so the later rows for this code are not copied.
                    rs.MoveNext()
                Loop
                If rs Is Nothing = False Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rs Is Nothing = False Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                ' Flags the failure so the result is forced to False at the end, even if earlier
                ' rows were already copied.
                fallo_tmp_m9 = True
            End Try
            ' An empty codigo2 or codigo3 means no lookup at all for that slot, so callers may
            ' pass fewer than three codes.
            If codigo2_m9 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_esc_m9(cuenta_mst_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "' and codigo = '" & sql_esc_m9(codigo2_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If rs Is Nothing = False Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs Is Nothing = False Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    fallo_tmp_m9 = True
                End Try
            End If
            If codigo3_m9 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_esc_m9(cuenta_mst_m9) & "' and num_part = '" & sql_esc_m9(num_part_m9) & "' and codigo = '" & sql_esc_m9(codigo3_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If rs Is Nothing = False Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs Is Nothing = False Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    fallo_tmp_m9 = True
                End Try
            End If
        Catch ex As Exception
            ' This outer handler does not set fallo_tmp_m9, so the result depends only on what the
            ' inner steps already recorded.
            Err.Clear()
            If rs Is Nothing = False Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
        End Try
        ' Example: codigo1 copies two rows, so the result is True, and then the codigo2 lookup
        ' fails and sets fallo_tmp_m9. The function returns False, and elim_tmp deletes nothing.
        If fallo_tmp_m9 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Deletes the temporales rows for the account and partition only after reg_lv1_tmp_id reports
    ''' that they reached history. A False result leaves the rows in place.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m9 As String, ByVal num_part_elim_tmp_m9 As String, ByVal nom_cuenta_elim_tmp_m9 As String, ByVal particion_elim_tmp_m9 As String, ByVal codigo1_elim_tmp_m9 As String, ByVal codigo2_elim_tmp_m9 As String, ByVal codigo3_elim_tmp_m9 As String) As Boolean
        Try
            ' The partition and name are passed in swapped positions to fit reg_lv1_tmp_id's
            ' parameter order.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m9, num_part_elim_tmp_m9, particion_elim_tmp_m9, nom_cuenta_elim_tmp_m9, codigo1_elim_tmp_m9, codigo2_elim_tmp_m9, codigo3_elim_tmp_m9) = True Then
                ' AND binds tighter than OR, so the WHERE clause reads as three groups, each
                ' matching the account, the partition and one code. A row is removed if it fits
                ' any of the groups.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_esc_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_esc_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_esc_m9(codigo1_elim_tmp_m9) & "' or cuenta_mst = '" & sql_esc_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_esc_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_esc_m9(codigo2_elim_tmp_m9) & "' or cuenta_mst = '" & sql_esc_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_esc_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_esc_m9(codigo3_elim_tmp_m9) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' The event log entry carries only the first code, while errors_log receives the full
            ' account, name, partition and code details.
            eventlog_control.WriteEntry(" Module2.9 - elim_tmp " & codigo1_elim_tmp_m9)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - - elim_tmp - " & cuenta_mst_elim_tmp_m9 & " - " & nom_cuenta_elim_tmp_m9 & " num_part: " & num_part_elim_tmp_m9 & " codigo: " & codigo1_elim_tmp_m9 & " particion:" & particion_elim_tmp_m9)
        End Try
    End Function
End Module
