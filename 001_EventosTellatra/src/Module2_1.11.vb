Partial Module Module2_1

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal: a'b becomes a''b,
    ''' which the database reads back as a'b. Every account, partition, name and code parameter
    ''' written into the queries below passes through here.
    ''' </summary>
    Private Function comillas_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Handles an opening report for one account and partition in five steps. It marks apertura,
    ''' clears cierre, updates horario, moves the APNR, RPAP and CINB temporary events to history
    ''' through elim_tmp, and restarts the autotest timer. Each step has its own Try, so a failed
    ''' step is logged with the account details and the later steps still run. dbs, fecha_mon,
    ''' hora_mon and idioma are read from the enclosing module, not from the parameters.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m1 As String, ByVal num_part_m1 As String, ByVal nom_cuenta_m1 As String, ByVal particion_m1 As String) As Boolean
        ' These four recordsets only test whether a row exists. All writes go through dbs.Execute
        ' rather than through the recordsets, which is why they are opened read-only.
        Dim rec_ap As ADODB.Recordset
        Dim rec_c As ADODB.Recordset
        Dim rec_horario As ADODB.Recordset
        Dim rec_autotest As ADODB.Recordset
        ' The outer Try catches anything the inner blocks do not, and closes whichever recordsets
        ' are still open.
        Try
            Try
                'usa columna apertura de tabla apertura
                rec_ap = New ADODB.Recordset
                ' Existence check on the account and partition key. EOF straight after opening
                ' means there is no row for this key yet.
                rec_ap.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An existing row gets apertura set to '1' and is stamped with the reported date
                ' and time; the stored nom_cuenta and particion are kept as they are.
                If rec_ap.EOF <> True Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'")
                    Catch ex As Exception
                        ' Only this statement is covered here, so a failed update is logged and
                        ' control still reaches the recordset close and the cierre step.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - apertura - Update" & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    End Try
                Else
                    ' With no row yet, one is inserted that also carries the name and partition,
                    ' so the next opening for this key takes the update path.
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & comillas_sql(cuenta_m1) & "','" & comillas_sql(num_part_m1) & "','1','" & comillas_sql(nom_cuenta_m1) & "','" & comillas_sql(particion_m1) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - apertura - Insert into" & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    End Try
                End If
                ' State > 0 means the recordset is open, so Close is called only on an open
                ' recordset before the reference is dropped.
                If Not rec_ap Is Nothing Then
                    If rec_ap.State > 0 Then rec_ap.Close()
                    rec_ap = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object so this handled error does not stay
                ' visible to later code that checks Err.
                Err.Clear()
                If Not rec_ap Is Nothing Then
                    If rec_ap.State > 0 Then rec_ap.Close()
                    rec_ap = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            'usa columna cierre de tabla cierre
            Try
                rec_c = New ADODB.Recordset
                ' Unlike apertura, cierre is never inserted. If the key has no cierre row, nothing
                ' is written.
                rec_c.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_c.EOF <> True Then
                    ' The flags are stored as the text '0' and '1', here and in apertura, so
                    ' anything that reads them compares strings.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'")
                End If

                If Not rec_c Is Nothing Then
                    If rec_c.State > 0 Then rec_c.Close()
                    rec_c = Nothing
                End If
            Catch ex As Exception
                ' A failure in the cierre step is logged with its own label and does not stop the
                ' horario or autotest steps.
                Err.Clear()
                If Not rec_c Is Nothing Then
                    If rec_c.State > 0 Then rec_c.Close()
                    rec_c = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - cierre - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            'usa columna apertura de tabla horario
            Try
                rec_horario = New ADODB.Recordset
                ' The same existence-only rule as for cierre applies: a key without a horario row
                ' gets none created.
                rec_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_horario.EOF <> True Then
                    ' One statement sets both flags, so after it runs the schedule row reads
                    ' apertura '1' and cierre '0' together.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'")
                End If

                If Not rec_horario Is Nothing Then
                    If rec_horario.State > 0 Then rec_horario.Close()
                    rec_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_horario Is Nothing Then
                    If rec_horario.State > 0 Then rec_horario.Close()
                    rec_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - horario - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            'usa columnas APNR RPAP CINB para eliminar bloq de cierre nocturno sin rearme
            elim_tmp(cuenta_m1, num_part_m1, nom_cuenta_m1, particion_m1, "APNR", "RPAP", "CINB")

            ' By this point elim_tmp has already copied and deleted the temporary codes. The
            ' autotest step runs whether or not any were found.
            Try
                rec_autotest = New ADODB.Recordset
                ' select * is used because the sincronico column is read from the returned row.
                rec_autotest.Open("select * from autotest where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_autotest.EOF <> True Then
                    ' A null sincronico leaves the timer untouched, and so does any value whose
                    ' text form is not exactly "False". Only those rows are restarted by an
                    ' opening.
                    If Not IsDBNull(rec_autotest.Fields("sincronico").Value) Then
                        If rec_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the count: temp1 goes back to '0', hor_ini to the current
                            ' 24-hour time as HH:mm:ss, and fecha to today as dd/MM/yyyy with the
                            ' day first. Now.ToUniversalTime.ToLocalTime converts to UTC and back,
                            ' so the value is local service time. The report's fecha_mon and
                            ' hora_mon are not used here.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & comillas_sql(cuenta_m1) & "' and num_part = '" & comillas_sql(num_part_m1) & "'")
                        End If
                    End If
                End If

                If Not rec_autotest Is Nothing Then
                    If rec_autotest.State > 0 Then rec_autotest.Close()
                    rec_autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_autotest Is Nothing Then
                    If rec_autotest.State > 0 Then rec_autotest.Close()
                    rec_autotest = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Reached only for errors raised outside the inner Try blocks. Every recordset is
            ' closed here because any of them might still be open.
            Err.Clear()
            If Not rec_ap Is Nothing Then
                If rec_ap.State > 0 Then rec_ap.Close()
                rec_ap = Nothing
            End If
            If Not rec_c Is Nothing Then
                If rec_c.State > 0 Then rec_c.Close()
                rec_c = Nothing
            End If
            If Not rec_horario Is Nothing Then
                If rec_horario.State > 0 Then rec_horario.Close()
                rec_horario = Nothing
            End If
            If Not rec_autotest Is Nothing Then
                If rec_autotest.State > 0 Then rec_autotest.Close()
                rec_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - varios_apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
    End Function

    ''' <summary>
    ''' Copies every temporales row that matches the account, the partition and each of up to three
    ''' event codes into history, with one hist_dat_id call per row. It returns True if at least one
    ''' row was handed to hist_dat_id under any code and no code's query or copy failed, and
    ''' elim_tmp uses that result to decide whether to delete. The parameter order puts particion
    ''' before nom_cuenta, the reverse of elim_tmp, and both are used only in log text here.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m1 As String, ByVal num_part_m1 As String, ByVal particion_m1 As String, ByVal nom_cuenta_m1 As String, ByVal codigo1_m1 As String, ByVal codigo2_m1 As String, ByVal codigo3_m1 As String) As Boolean
        ' Starts as False, so a key with no matching rows, or a first query that fails before any
        ' row, leaves the result False.
        reg_lv1_tmp_id = False
        Dim rec As ADODB.Recordset
        Dim fallo_tmp_m1 As Boolean = False
        Try
            Try
                rec = New ADODB.Recordset
                ' The first code is always queried, even when it is empty. Codes 2 and 3 are
                ' queried only when they are non-empty.
                rec.Open("select * from temporales where cuenta_mst = '" & comillas_sql(cuenta_mst_m1) & "' and " & _
                         "num_part = '" & comillas_sql(num_part_m1) & "' and " & _
                         "codigo = '" & comillas_sql(codigo1_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Each pass sends one row and then advances. A failure partway through jumps to
                ' the catch; rows already handed to hist_dat_id stay sent, and the result is set
                ' to False at the end so nothing is deleted.
                Do While rec.EOF <> True
                    ' idioma only chooses the label recorded as the registering user. All other
                    ' values are copied from the row as text, and a null column arrives as an
                    ' empty string through DBNull.ToString.
                    If idioma = "English" Then
                        ' The array has fourteen positional slots: account, partition, code, type,
                        ' priority, description, name, particion, time, date, registering label,
                        ' receptor, linea, and Nothing last. This order must stay in step with
                        ' what hist_dat_id expects, and it is repeated identically in all six
                        ' calls.
                        Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                         (rec.Fields("num_part").Value.ToString), _
                                         (rec.Fields("codigo").Value.ToString), _
                                         (rec.Fields("tipo").Value.ToString), _
                                         (rec.Fields("prioridad").Value.ToString), _
                                         (rec.Fields("descripcion").Value.ToString), _
                                         (rec.Fields("nom_cuenta").Value.ToString), _
                                         (rec.Fields("particion").Value.ToString), _
                                         (rec.Fields("hora").Value.ToString), _
                                         (rec.Fields("fecha").Value.ToString), _
                                         "Automatic Registration System", _
                                         (rec.Fields("receptor").Value.ToString), _
                                         (rec.Fields("linea").Value.ToString), Nothing})
                    Else
                        Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                         (rec.Fields("num_part").Value.ToString), _
                                         (rec.Fields("codigo").Value.ToString), _
                                         (rec.Fields("tipo").Value.ToString), _
                                         (rec.Fields("prioridad").Value.ToString), _
                                         (rec.Fields("descripcion").Value.ToString), _
                                         (rec.Fields("nom_cuenta").Value.ToString), _
                                         (rec.Fields("particion").Value.ToString), _
                                         (rec.Fields("hora").Value.ToString), _
                                         (rec.Fields("fecha").Value.ToString), _
                                         "Registro Automático del Sistema", _
                                         (rec.Fields("receptor").Value.ToString), _
                                         (rec.Fields("linea").Value.ToString), Nothing})
                    End If
                    ' Set for each row, not for each query, so True means at least one row was
                    ' actually passed on for copying.
                    reg_lv1_tmp_id = True
                    rec.MoveNext()
                Loop
                If Not rec Is Nothing Then
                    If rec.State > 0 Then rec.Close()
                    rec = Nothing
                End If
            Catch ex As Exception
                ' A failed query or copy for code 1 is logged and the code 2 and code 3 blocks
                ' still run. rec is reused, so it must be closed and cleared before the next New.
                Err.Clear()
                If Not rec Is Nothing Then
                    If rec.State > 0 Then rec.Close()
                    rec = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                fallo_tmp_m1 = True
            End Try
            ' varios_apertura always supplies three non-empty codes, so all three queries run on
            ' that path.
            If codigo2_m1 <> "" Then
                Try
                    rec = New ADODB.Recordset
                    rec.Open("select * from temporales where cuenta_mst = '" & comillas_sql(cuenta_mst_m1) & "' and " & _
                             "num_part = '" & comillas_sql(num_part_m1) & "' and " & _
                             "codigo = '" & comillas_sql(codigo2_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rec.EOF <> True
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                             (rec.Fields("num_part").Value.ToString), _
                                             (rec.Fields("codigo").Value.ToString), _
                                             (rec.Fields("tipo").Value.ToString), _
                                             (rec.Fields("prioridad").Value.ToString), _
                                             (rec.Fields("descripcion").Value.ToString), _
                                             (rec.Fields("nom_cuenta").Value.ToString), _
                                             (rec.Fields("particion").Value.ToString), _
                                             (rec.Fields("hora").Value.ToString), _
                                             (rec.Fields("fecha").Value.ToString), _
                                             "Automatic Registration System", _
                                             (rec.Fields("receptor").Value.ToString), _
                                             (rec.Fields("linea").Value.ToString), Nothing})
                        Else
                            Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                             (rec.Fields("num_part").Value.ToString), _
                                             (rec.Fields("codigo").Value.ToString), _
                                             (rec.Fields("tipo").Value.ToString), _
                                             (rec.Fields("prioridad").Value.ToString), _
                                             (rec.Fields("descripcion").Value.ToString), _
                                             (rec.Fields("nom_cuenta").Value.ToString), _
                                             (rec.Fields("particion").Value.ToString), _
                                             (rec.Fields("hora").Value.ToString), _
                                             (rec.Fields("fecha").Value.ToString), _
                                             "Registro Automático del Sistema", _
                                             (rec.Fields("receptor").Value.ToString), _
                                             (rec.Fields("linea").Value.ToString), Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rec.MoveNext()
                    Loop
                    If Not rec Is Nothing Then
                        If rec.State > 0 Then rec.Close()
                        rec = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rec Is Nothing Then
                        If rec.State > 0 Then rec.Close()
                        rec = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    fallo_tmp_m1 = True
                End Try
            End If
            ' Same rule as for code 2: the third code is skipped entirely when it is empty.
            If codigo3_m1 <> "" Then
                Try
                    rec = New ADODB.Recordset
                    rec.Open("select * from temporales where cuenta_mst = '" & comillas_sql(cuenta_mst_m1) & "' and " & _
                             "num_part = '" & comillas_sql(num_part_m1) & "' and " & _
                             "codigo = '" & comillas_sql(codigo3_m1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rec.EOF <> True
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                             (rec.Fields("num_part").Value.ToString), _
                                             (rec.Fields("codigo").Value.ToString), _
                                             (rec.Fields("tipo").Value.ToString), _
                                             (rec.Fields("prioridad").Value.ToString), _
                                             (rec.Fields("descripcion").Value.ToString), _
                                             (rec.Fields("nom_cuenta").Value.ToString), _
                                             (rec.Fields("particion").Value.ToString), _
                                             (rec.Fields("hora").Value.ToString), _
                                             (rec.Fields("fecha").Value.ToString), _
                                             "Automatic Registration System", _
                                             (rec.Fields("receptor").Value.ToString), _
                                             (rec.Fields("linea").Value.ToString), Nothing})
                        Else
                            Call hist_dat_id(New String() {(rec.Fields("cuenta_mst").Value.ToString), _
                                             (rec.Fields("num_part").Value.ToString), _
                                             (rec.Fields("codigo").Value.ToString), _
                                             (rec.Fields("tipo").Value.ToString), _
                                             (rec.Fields("prioridad").Value.ToString), _
                                             (rec.Fields("descripcion").Value.ToString), _
                                             (rec.Fields("nom_cuenta").Value.ToString), _
                                             (rec.Fields("particion").Value.ToString), _
                                             (rec.Fields("hora").Value.ToString), _
                                             (rec.Fields("fecha").Value.ToString), _
                                             "Registro Automático del Sistema", _
                                             (rec.Fields("receptor").Value.ToString), _
                                             (rec.Fields("linea").Value.ToString), Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rec.MoveNext()
                    Loop
                    If Not rec Is Nothing Then
                        If rec.State > 0 Then rec.Close()
                        rec = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rec Is Nothing Then
                        If rec.State > 0 Then rec.Close()
                        rec = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
                    fallo_tmp_m1 = True
                End Try
            End If
        Catch ex As Exception
            ' Outer catch for errors outside the three blocks. rec may still hold whichever query
            ' was last opened.
            Err.Clear()
            If Not rec Is Nothing Then
                If rec.State > 0 Then rec.Close()
                rec = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - - reg_lv1_tmp_id - " & cuenta_mst_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
        If fallo_tmp_m1 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Moves temporary events to history and then removes them. reg_lv1_tmp_id does the copying,
    ''' and the delete runs only if it reports at least one copied row; if none were copied, the
    ''' temporales rows stay in place. particion and nom_cuenta are passed in swapped order to match
    ''' reg_lv1_tmp_id's signature.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m1 As String, ByVal num_part_elim_tmp_m1 As String, ByVal nom_cuenta_elim_tmp_m1 As String, ByVal particion_elim_tmp_m1 As String, ByVal codigo1_elim_tmp_m1 As String, ByVal codigo2_elim_tmp_m1 As String, ByVal codigo3_elim_tmp_m1 As String) As Boolean
        Try
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m1, num_part_elim_tmp_m1, particion_elim_tmp_m1, nom_cuenta_elim_tmp_m1, codigo1_elim_tmp_m1, codigo2_elim_tmp_m1, codigo3_elim_tmp_m1) = True Then
                ' SQL evaluates AND before OR, so this WHERE clause is three
                ' account-partition-code conjunctions joined by OR. Each branch repeats the
                ' account and partition, so with APNR, RPAP and CINB only those three codes for
                ' this one key are deleted. Dropping the key from any branch would widen the
                ' delete to other accounts.
                dbs.Execute("delete from temporales where cuenta_mst = '" & comillas_sql(cuenta_mst_elim_tmp_m1) & "' and num_part = '" & comillas_sql(num_part_elim_tmp_m1) & "' and codigo = '" & comillas_sql(codigo1_elim_tmp_m1) & "' or " & _
                            "cuenta_mst = '" & comillas_sql(cuenta_mst_elim_tmp_m1) & "' and num_part = '" & comillas_sql(num_part_elim_tmp_m1) & "' and codigo = '" & comillas_sql(codigo2_elim_tmp_m1) & "' or " & _
                            "cuenta_mst = '" & comillas_sql(cuenta_mst_elim_tmp_m1) & "' and num_part = '" & comillas_sql(num_part_elim_tmp_m1) & "' and codigo = '" & comillas_sql(codigo3_elim_tmp_m1) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' Only the first code goes to the service event log, while errors_log receives the
            ' full account, name, partition and message.
            eventlog_control.WriteEntry(" Module2.1 - elim_tmp " & codigo1_elim_tmp_m1)
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - - elim_tmp - " & cuenta_mst_elim_tmp_m1 & " - " & nom_cuenta_elim_tmp_m1 & " num_part: " & num_part_elim_tmp_m1 & " codigo: " & codigo1_elim_tmp_m1 & " particion:" & particion_elim_tmp_m1)
        End Try
    End Function

End Module
