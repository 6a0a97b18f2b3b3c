' Records an opening event for one account partition by updating several tables through the shared
' connection dbs. varios_apertura marks the apertura row as open with the shared fecha_mon and
' hora_mon values, inserting the row if it is absent. It then clears the cierre flag, sets the
' horario flags and calls elim_tmp, which deletes the APNR, RPAP and CINB rows from temporales
' only after reg_lv1_tmp_id has copied them into history. Last, it resets the autotest timer for
' non-synchronous rows. Each value spliced into SQL passes through texto_sql_m3, and failures are
' written to errors_log instead of being rethrown.
Partial Module Module2_3

    ''' <summary>
    ''' Doubles every apostrophe so a value stays inside its single-quoted SQL literal. For example,
    ''' O'Brien becomes O''Brien, which the database reads back as O'Brien instead of as the end of
    ''' the string.
    ''' </summary>
    Private Function texto_sql_m3(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Runs five steps in a fixed order: apertura, cierre, horario, moving temporary rows, and
    ''' autotest. Each step has its own Try, so a failure in one table is logged and the later steps
    ''' still run.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m3 As String, ByVal num_part_m3 As String, ByVal nom_cuenta_m3 As String, ByVal particion_m3 As String) As Boolean

        Dim rs_apertura As ADODB.Recordset
        Dim rs_cierre As ADODB.Recordset
        Dim rs_horario As ADODB.Recordset
        Dim rs_autotest As ADODB.Recordset

        Try

            Try
                rs_apertura = New ADODB.Recordset
                ' The read-only dynamic cursor is used only to test whether the row exists, which
                ' decides between the update and the insert below.
                rs_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_apertura.EOF = False Then
                    Try
                        ' An existing row keeps its stored nom_cuenta and particion. Only the open
                        ' flag and the shared monitor date and time are overwritten.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & texto_sql_m3(fecha_mon) & "', hora = '" & texto_sql_m3(hora_mon) & "' where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the legacy VB Err object so a stale error number is not
                        ' carried past this handler. The exception itself is passed to errors_log.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - apertura - Update" & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
                    End Try
                Else
                    Try
                        ' A new row needs all seven columns, so the account name and partition
                        ' supplied by the caller are stored only on this insert path.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & texto_sql_m3(cuenta_m3) & "','" & texto_sql_m3(num_part_m3) & "','1','" & texto_sql_m3(nom_cuenta_m3) & "','" & texto_sql_m3(particion_m3) & "','" & texto_sql_m3(fecha_mon) & "','" & texto_sql_m3(hora_mon) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - apertura - Insert into" & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
                    End Try
                End If
                ' State greater than zero means the recordset is still open. Closing only in that
                ' case avoids calling Close on a recordset whose Open failed, and the reference is
                ' released afterwards.
                If Not IsNothing(rs_apertura) Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                ' The catch path repeats the cleanup, so a recordset is not left open when Open,
                ' EOF or an inner statement fails.
                If Not IsNothing(rs_apertura) Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
                ' This message carries the account, name, partition number and partition, so
                ' failures can be traced to one partition.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            Try
                rs_cierre = New ADODB.Recordset
                ' Cierre is only updated when a row already exists. No row is inserted, so an
                ' account without a cierre row is left unchanged.
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_cierre.EOF = False Then
                    ' Setting cierre to '0' clears the closed state that would otherwise sit
                    ' beside the apertura = '1' set above.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'")
                End If
                If Not IsNothing(rs_cierre) Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not IsNothing(rs_cierre) Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - cierre - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            Try
                rs_horario = New ADODB.Recordset
                ' The horario row is also updated only if it exists, and both its flags change in
                ' one statement.
                rs_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_horario.EOF = False Then
                    ' Both flags are written together, apertura = '1' and cierre = '0', so the
                    ' schedule row never holds one changed flag without the other.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'")
                End If
                If Not IsNothing(rs_horario) Then
                    If rs_horario.State > 0 Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not IsNothing(rs_horario) Then
                    If rs_horario.State > 0 Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - horario - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
            End Try

            ' The three codes are passed as one set. The rows for all three are first copied into
            ' history and then deleted together, and the deletion happens only when every copy
            ' succeeded. The Boolean result is not used here.
            elim_tmp(cuenta_m3, num_part_m3, nom_cuenta_m3, particion_m3, "APNR", "RPAP", "CINB")

            Try
                rs_autotest = New ADODB.Recordset
                ' The row is read with select * because the sincronico column is checked below.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_autotest.EOF = False Then
                    ' A null sincronico skips the reset. The text comparison matches a boolean
                    ' false field, whose ToString gives "False", so a true or any other value
                    ' leaves autotest unchanged.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting Now to UTC and back gives local time. hor_ini uses a
                            ' 24-hour HH:mm:ss time, so a quarter past two in the afternoon is
                            ' written as 14:15:00, and fecha is written day first as dd/MM/yyyy.
                            ' temp1 goes back to '0' in the same statement.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m3(cuenta_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "'")
                        End If
                    End If
                End If
                If Not IsNothing(rs_autotest) Then
                    If rs_autotest.State > 0 Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not IsNothing(rs_autotest) Then
                    If rs_autotest.State > 0 Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
                ' Only the method and step are logged here; the account details are not included.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' The outer handler closes any of the four recordsets still referenced, because an
            ' exception outside the inner handlers could leave one of them open.
            Err.Clear()
            If Not IsNothing(rs_apertura) Then
                If rs_apertura.State > 0 Then
                    rs_apertura.Close()
                End If
                rs_apertura = Nothing
            End If
            If Not IsNothing(rs_cierre) Then
                If rs_cierre.State > 0 Then
                    rs_cierre.Close()
                End If
                rs_cierre = Nothing
            End If
            If Not IsNothing(rs_horario) Then
                If rs_horario.State > 0 Then
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If
            If Not IsNothing(rs_autotest) Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
        End Try

    End Function

    ''' <summary>
    ''' Copies temporales rows for up to three codes into history and credits them to the automatic
    ''' system. Returns True if at least one row was copied across all codes. A failure on one code
    ''' is logged and the next code is still tried, but the result is then False.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m3 As String, ByVal num_part_m3 As String, ByVal particion_m3 As String, ByVal nom_cuenta_m3 As String, ByVal codigo1_m3 As String, ByVal codigo2_m3 As String, ByVal codigo3_m3 As String) As Boolean

        ' With no matching rows and no failures, the result stays False, so elim_tmp deletes
        ' nothing.
        reg_lv1_tmp_id = False

        Dim rs As ADODB.Recordset
        ' Failures from the three code blocks are collected here instead of returning early, so
        ' the later codes are still copied.
        Dim fallo_tmp_m3 As Boolean = False

        Try

            Try
                rs = New ADODB.Recordset
                ' The first code is always queried, even when empty. The second and third codes
                ' are skipped when empty.
                rs.Open("select * from temporales where cuenta_mst = '" & texto_sql_m3(cuenta_mst_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "' and codigo = '" & texto_sql_m3(codigo1_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rs.EOF = False
                    ' The shared idioma setting picks the text credited as the registrant.
                    ' "English" gives the English text, and any other value gives the Spanish
                    ' text.
                    If idioma = "English" Then
                        ' Each column is passed as a string, and a DBNull column becomes an empty
                        ' string through ToString. The last argument is Nothing.
                        hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                    Else
                        hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                    End If
                    ' Set on the first copied row. Any failure sets it back to False at the end,
                    ' so elim_tmp deletes nothing.
                    reg_lv1_tmp_id = True
                    rs.MoveNext()
                Loop
                If Not IsNothing(rs) Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not IsNothing(rs) Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
                ' Rows already passed to hist_dat_id before the failure stay in history. The final
                ' result becomes False, so those rows also remain in temporales and are copied
                ' again on a later call for the same codes.
                fallo_tmp_m3 = True
            End Try

            ' An empty second code is skipped entirely, so it can neither copy rows nor set the
            ' failure flag.
            If codigo2_m3 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & texto_sql_m3(cuenta_mst_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "' and codigo = '" & texto_sql_m3(codigo2_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                        Else
                            hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                        End If
                        ' The result is set on every copied row, but it only matters once, since
                        ' it can only stay True or be overridden at the end.
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If Not IsNothing(rs) Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not IsNothing(rs) Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
                    fallo_tmp_m3 = True
                End Try
            End If

            ' The same skip rule applies to the third code, so callers may pass just one or two
            ' codes.
            If codigo3_m3 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & texto_sql_m3(cuenta_mst_m3) & "' and num_part = '" & texto_sql_m3(num_part_m3) & "' and codigo = '" & texto_sql_m3(codigo3_m3) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                        Else
                            hist_dat_id(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing)
                        End If
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If Not IsNothing(rs) Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not IsNothing(rs) Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
                    fallo_tmp_m3 = True
                End Try
            End If

        Catch ex As Exception
            ' This handler does not set fallo_tmp_m3, so an error caught only here keeps whatever
            ' result the earlier blocks produced.
            Err.Clear()
            If Not IsNothing(rs) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " particion:" & particion_m3)
        End Try

        ' Any logged failure overrides rows that were copied. For example, if the first code
        ' copies two rows and the second code fails, the result is False.
        If fallo_tmp_m3 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Copies first and deletes second, so temporary rows are removed only after reg_lv1_tmp_id
    ''' reports that every code's rows reached history.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m3 As String, ByVal num_part_elim_tmp_m3 As String, ByVal nom_cuenta_elim_tmp_m3 As String, ByVal particion_elim_tmp_m3 As String, ByVal codigo1_elim_tmp_m3 As String, ByVal codigo2_elim_tmp_m3 As String, ByVal codigo3_elim_tmp_m3 As String) As Boolean

        Try
            ' reg_lv1_tmp_id takes the partition before the account name, which is the reverse of
            ' this method's own parameters, so the arguments are swapped here on purpose.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m3, num_part_elim_tmp_m3, particion_elim_tmp_m3, nom_cuenta_elim_tmp_m3, codigo1_elim_tmp_m3, codigo2_elim_tmp_m3, codigo3_elim_tmp_m3) = True Then
                ' SQL evaluates AND before OR, so each of the three groups matches the same
                ' account and partition with one code. For example, with APNR, RPAP and CINB, one
                ' statement removes that partition's rows carrying any of those three codes.
                dbs.Execute("delete from temporales where cuenta_mst = '" & texto_sql_m3(cuenta_mst_elim_tmp_m3) & "' and num_part = '" & texto_sql_m3(num_part_elim_tmp_m3) & "' and codigo = '" & texto_sql_m3(codigo1_elim_tmp_m3) & "' or cuenta_mst = '" & texto_sql_m3(cuenta_mst_elim_tmp_m3) & "' and num_part = '" & texto_sql_m3(num_part_elim_tmp_m3) & "' and codigo = '" & texto_sql_m3(codigo2_elim_tmp_m3) & "' or cuenta_mst = '" & texto_sql_m3(cuenta_mst_elim_tmp_m3) & "' and num_part = '" & texto_sql_m3(num_part_elim_tmp_m3) & "' and codigo = '" & texto_sql_m3(codigo3_elim_tmp_m3) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' The failure is also written to the service event log. That entry names only the
            ' first code, while the detailed message goes to errors_log.
            eventlog_control.WriteEntry(" Module2.3 - elim_tmp " & codigo1_elim_tmp_m3)
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - - elim_tmp - " & cuenta_mst_elim_tmp_m3 & " - " & nom_cuenta_elim_tmp_m3 & " num_part: " & num_part_elim_tmp_m3 & " codigo: " & codigo1_elim_tmp_m3 & " particion:" & particion_elim_tmp_m3)
        End Try

    End Function

End Module
