' Records an opening for an account and partition in the apertura, cierre, horario and autotest
' tables, then moves pending temporales rows into history. varios_apertura runs these steps in
' order. It marks apertura, inserting the row if it is absent. It clears the cierre and horario
' flags on rows that already exist, calls elim_tmp for three fixed codes, and resets the autotest
' timer when sincronico reads False. elim_tmp calls reg_lv1_tmp_id, which hands each matching
' temporales row to hist_dat_id, and deletes those rows only when that call reports success. SQL
' is built by concatenation on the shared dbs connection, with sql_texto_m5 doubling quotes in the
' text arguments, and each table step has its own Try so a failure is logged and later steps still
' run.
Partial Module Module2_5
    '____________________________________________________________________________________________________________________________________-
    'Funcion: varios_apertura
    'Objetivo: cuando hay varios usuarios codigo 407 en el mismo evento
    '___________________________________________________________________________________________________________________________________
    Private Function varios_apertura(ByVal cuenta_m5 As String, ByVal num_part_m5 As String, ByVal nom_cuenta_m5 As String, ByVal particion_m5 As String) As Boolean
        ' The four recordsets are declared at method scope so the outer Catch can close whichever
        ' one is still open; each is opened with a dynamic, read-only cursor.
        Dim rec_apertura_hmi As ADODB.Recordset
        Dim rec_horario As ADODB.Recordset
        Dim rec_cierre_hmi As ADODB.Recordset
        Dim rec_auto_test As ADODB.Recordset
        Try

            ' oblig is passed to each dbs.Execute call and receives the records-affected count,
            ' which is not read afterwards.
            Dim oblig As Object
            Try

                rec_apertura_hmi = New ADODB.Recordset
                ' The recordset is only used to test whether the row exists.
                rec_apertura_hmi.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Update or insert by probe: an existing row gets apertura '1' plus the current
                ' fecha_mon and hora_mon; otherwise a new row is inserted that also carries
                ' nom_cuenta and particion, which the update path leaves as they are.
                If rec_apertura_hmi.EOF = False Then
                    ' The write has its own Try so its log entry is tagged "Update" or "Insert
                    ' into" and the section still goes on to close its recordset normally.
                    Try
                        dbs.Execute("update apertura set apertura = '" & "1" & "', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", oblig)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - apertura - Update" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    End Try
                Else
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_texto_m5(cuenta_m5) & "','" & sql_texto_m5(num_part_m5) & "','" & "1" & "','" & sql_texto_m5(nom_cuenta_m5) & "','" & sql_texto_m5(particion_m5) & "','" & fecha_mon & "','" & hora_mon & "')", oblig)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - apertura - Insert into" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    End Try

                End If
                ' Close is called only when State is above zero, because ADO raises an error when
                ' closing a recordset that is already closed; setting the variable to Nothing
                ' drops the COM reference.
                If Not rec_apertura_hmi Is Nothing Then
                    If rec_apertura_hmi.State > 0 Then rec_apertura_hmi.Close() 'cerramos
                    rec_apertura_hmi = Nothing 'vaciamos el objeto
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object; the same close-and-release steps as on
                ' success run here so a recordset opened before the failure is not left open.
                Err.Clear()
                If Not rec_apertura_hmi Is Nothing Then
                    If rec_apertura_hmi.State > 0 Then rec_apertura_hmi.Close() 'cerramos
                    rec_apertura_hmi = Nothing 'vaciamos el objeto
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            Try

                ' Unlike apertura, cierre is only changed when a row already exists; no row is
                ' created when the probe finds nothing.
                rec_cierre_hmi = New ADODB.Recordset
                rec_cierre_hmi.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_cierre_hmi.EOF = False Then
                    dbs.Execute("update cierre set cierre = '" & "0" & "' where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", oblig)

                End If

                If Not rec_cierre_hmi Is Nothing Then
                    If rec_cierre_hmi.State > 0 Then rec_cierre_hmi.Close() 'cerramos
                    rec_cierre_hmi = Nothing 'vaciamos el objeto
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_cierre_hmi Is Nothing Then
                    If rec_cierre_hmi.State > 0 Then rec_cierre_hmi.Close() 'cerramos
                    rec_cierre_hmi = Nothing 'vaciamos el objeto
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - cierre - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            'Horario
            Try
                rec_horario = New ADODB.Recordset
                rec_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' horario follows the same rule as cierre: only an existing row is touched,
                ' getting apertura '1' and cierre '0' in one statement.
                If rec_horario.EOF = False Then
                    dbs.Execute("update " & "horario" & " set apertura = '" & "1" & "', cierre = '" & "0" & "' where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", oblig)
                End If
                If Not rec_horario Is Nothing Then
                    If rec_horario.State > 0 Then rec_horario.Close() 'cerramos
                    rec_horario = Nothing 'vaciamos el objeto
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_horario Is Nothing Then
                    If rec_horario.State > 0 Then rec_horario.Close() 'cerramos
                    rec_horario = Nothing 'vaciamos el objeto
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - horario - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            'eliminacion de temporales
            elim_tmp(cuenta_m5, num_part_m5, nom_cuenta_m5, particion_m5, "APNR", "RPAP", "CINB") 'quitando temporales

            'Auto_test
            Try
                ' By this point elim_tmp has run for the three fixed codes; it handles its own
                ' errors, so a failure inside it does not reach this method's Catch.
                rec_auto_test = New ADODB.Recordset
                rec_auto_test.Open("select * from autotest where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_auto_test.EOF = False Then
                    ' A DBNull sincronico skips the reset. Otherwise its string form must equal
                    ' "False" exactly, which is what a Boolean false gives; True, or text in other
                    ' casing such as "false", leaves autotest unchanged.
                    If Not IsDBNull(rec_auto_test.Fields("sincronico").Value) Then
                        If rec_auto_test.Fields("sincronico").Value.ToString = "False" Then
                            ' Now.ToUniversalTime.ToLocalTime gives back local time, so hor_ini
                            ' and fecha take the local clock as HH:mm:ss and dd/MM/yyyy, e.g.
                            ' 2:05:09 PM is stored as 14:05:09; temp1 goes back to '0'.
                            dbs.Execute("update autotest set temp1 = '" & "0" & "', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto_m5(cuenta_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "'", oblig)
                        End If
                    End If
                End If
                If Not rec_auto_test Is Nothing Then
                    If rec_auto_test.State > 0 Then rec_auto_test.Close() 'cerramos
                    rec_auto_test = Nothing 'vaciamos el objeto
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_auto_test Is Nothing Then
                    If rec_auto_test.State > 0 Then rec_auto_test.Close() 'cerramos
                    rec_auto_test = Nothing 'vaciamos el objeto
                End If
                ' This log entry carries only the section name, without the account details the
                ' other sections add.
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - autotest")
            End Try


        Catch ex As Exception
            ' Outer catch: every recordset variable still holding an object is closed and released
            ' before logging; variables already set to Nothing by their own section are skipped by
            ' the Is Nothing test.
            Err.Clear()
            If Not rec_apertura_hmi Is Nothing Then
                If rec_apertura_hmi.State > 0 Then rec_apertura_hmi.Close() 'cerramos
                rec_apertura_hmi = Nothing 'vaciamos el objeto
            End If
            If Not rec_cierre_hmi Is Nothing Then
                If rec_cierre_hmi.State > 0 Then rec_cierre_hmi.Close() 'cerramos
                rec_cierre_hmi = Nothing 'vaciamos el objeto
            End If
            If Not rec_horario Is Nothing Then
                If rec_horario.State > 0 Then rec_horario.Close() 'cerramos
                rec_horario = Nothing 'vaciamos el objeto
            End If
            If Not rec_auto_test Is Nothing Then
                If rec_auto_test.State > 0 Then rec_auto_test.Close() 'cerramos
                rec_auto_test = Nothing 'vaciamos el objeto
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try

    End Function

    '______________________________________________________________________________________________________________
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m5 As String, ByVal num_part_m5 As String,
                     ByVal particion_m5 As String, ByVal nom_cuenta_m5 As String, ByVal codigo1_m5 As String, ByVal codigo2_m5 As String, ByVal codigo3_m5 As String) As Boolean

        ' Copies temporales rows for the account and partition under up to three codes to history
        ' via hist_dat_id. codigo1 is always queried, while codigo2 and codigo3 are skipped when
        ' empty.
        reg_lv1_tmp_id = False 'valor por defecto de la funcion
        Dim rec_temporales As ADODB.Recordset
        ' fallo_tmp_m5 records a failure in any of the three code blocks and is applied only at
        ' the very end, so a failing code does not stop the remaining codes from being copied.
        Dim fallo_tmp_m5 As Boolean = False

        Try
            Try
                rec_temporales = New ADODB.Recordset

                ' One code is read per block; the same variable is reused, and each block closes
                ' and releases its recordset before the next block opens a new one.
                rec_temporales.Open("select * from temporales where cuenta_mst = '" & sql_texto_m5(cuenta_mst_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "' and codigo = '" & sql_texto_m5(codigo1_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An empty result skips the loop entirely, leaving the result as it was before
                ' this block.
                Do Until rec_temporales.EOF = True

                    ' idioma must equal "English" exactly to get the English label; any other
                    ' value, including empty, selects the Spanish label.
                    If idioma = "English" Then
                        ' hist_dat_id receives a 14-element array in fixed order: cuenta_mst,
                        ' num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion,
                        ' hora, fecha, the system label, receptor, linea and a final Nothing. A
                        ' NULL column arrives as DBNull, whose ToString is an empty string.
                        hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Automatic Registration System", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                    End If

                    ' The result turns True as soon as any row for any of the three codes has been
                    ' sent to hist_dat_id; a failure on any code sets it back to False at the end
                    ' so that nothing is deleted.
                    reg_lv1_tmp_id = True

                    ' MoveNext must stay at the end of the loop body; without it EOF never turns
                    ' True and the same row is sent repeatedly.
                    rec_temporales.MoveNext()
                Loop
                If Not rec_temporales Is Nothing Then
                    If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                    rec_temporales = Nothing 'vaciamos el objeto
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rec_temporales Is Nothing Then
                    If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                    rec_temporales = Nothing 'vaciamos el objeto
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                ' Rows already passed to hist_dat_id before the error stay there, but the flag
                ' makes the final result False.
                fallo_tmp_m5 = True
            End Try

            ' An empty codigo2 means no query and no history for it; the codigo3 block below
            ' follows the same rule.
            If codigo2_m5 <> "" Then
                Try
                    rec_temporales = New ADODB.Recordset

                    rec_temporales.Open("select * from temporales where cuenta_mst = '" & sql_texto_m5(cuenta_mst_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "' and codigo = '" & sql_texto_m5(codigo2_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do Until rec_temporales.EOF = True


                        If idioma = "English" Then
                            hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Automatic Registration System", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                        End If

                        reg_lv1_tmp_id = True

                        rec_temporales.MoveNext()
                    Loop
                    If Not rec_temporales Is Nothing Then
                        If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                        rec_temporales = Nothing 'vaciamos el objeto
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rec_temporales Is Nothing Then
                        If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                        rec_temporales = Nothing 'vaciamos el objeto
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    ' Same handling as for codigo1: log with the code position in the message,
                    ' then flag the failure.
                    fallo_tmp_m5 = True
                End Try
            End If

            If codigo3_m5 <> "" Then
                Try
                    rec_temporales = New ADODB.Recordset
                    rec_temporales.Open("select * from temporales where cuenta_mst = '" & sql_texto_m5(cuenta_mst_m5) & "' and num_part = '" & sql_texto_m5(num_part_m5) & "' and codigo = '" & sql_texto_m5(codigo3_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Do Until rec_temporales.EOF = True
                        If idioma = "English" Then
                            hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Automatic Registration System", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rec_temporales.Fields("cuenta_mst").Value.ToString, rec_temporales.Fields("num_part").Value.ToString, rec_temporales.Fields("codigo").Value.ToString, rec_temporales.Fields("tipo").Value.ToString, rec_temporales.Fields("prioridad").Value.ToString, rec_temporales.Fields("descripcion").Value.ToString, rec_temporales.Fields("nom_cuenta").Value.ToString, rec_temporales.Fields("particion").Value.ToString, rec_temporales.Fields("hora").Value.ToString, rec_temporales.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_temporales.Fields("receptor").Value.ToString, rec_temporales.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True

                        rec_temporales.MoveNext()

                    Loop
                    If Not rec_temporales Is Nothing Then
                        If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                        rec_temporales = Nothing 'vaciamos el objeto
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rec_temporales Is Nothing Then
                        If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                        rec_temporales = Nothing 'vaciamos el objeto
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    fallo_tmp_m5 = True
                End Try
            End If
        Catch ex As Exception
            ' Reached only by errors outside the three inner blocks; it closes any recordset still
            ' held and logs with the account context.
            Err.Clear()
            If Not rec_temporales Is Nothing Then
                If rec_temporales.State > 0 Then rec_temporales.Close() 'cerramos
                rec_temporales = Nothing 'vaciamos el objeto
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try

        ' Worked case: codigo1 returns two rows, so the result is True, then opening the codigo2
        ' query fails. fallo_tmp_m5 is True, the function returns False, and elim_tmp keeps all
        ' temporales rows, including the two already copied.
        If fallo_tmp_m5 Then reg_lv1_tmp_id = False
    End Function
    '______________________________________________________________________________________________________________________________________________________
    'Nombre: elim_tmp
    'funcion que registra en el historico y elimina los temporales de los codigos indicados
    '_______________________________________________________________________________________________________________________________________________________

    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m5 As String, ByVal num_part_elim_tmp_m5 As String, ByVal nom_cuenta_elim_tmp_m5 As String, ByVal particion_elim_tmp_m5 As String, ByVal codigo1_elim_tmp_m5 As String, ByVal codigo2_elim_tmp_m5 As String, ByVal codigo3_elim_tmp_m5 As String) As Boolean
        Try
            ' Deletion depends on reg_lv1_tmp_id returning True, so rows are removed only after
            ' being copied with no block failing; finding no rows also means no delete.
            ' reg_lv1_tmp_id takes particion before nom_cuenta, the reverse of this method's
            ' parameters, and the call passes them in that order.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m5, num_part_elim_tmp_m5, particion_elim_tmp_m5, nom_cuenta_elim_tmp_m5, codigo1_elim_tmp_m5, codigo2_elim_tmp_m5, codigo3_elim_tmp_m5) = True Then
                Dim oblig As Object

                ' SQL gives AND precedence over OR, so the WHERE clause is three groups of
                ' account, partition and code joined by OR. A row is deleted when it matches the
                ' account and partition plus any one of the three codes as passed.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_texto_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_texto_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_texto_m5(codigo1_elim_tmp_m5) & "' or cuenta_mst = '" & sql_texto_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_texto_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_texto_m5(codigo2_elim_tmp_m5) & "' or cuenta_mst = '" & sql_texto_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_texto_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_texto_m5(codigo3_elim_tmp_m5) & "'", oblig)

            End If
        Catch ex As Exception
            Err.Clear()
            ' Failures are written both to the event log through eventlog_control, naming only
            ' codigo1, and to errors_log with the full account context.
            eventlog_control.WriteEntry(" Module2.5 - elim_tmp " & codigo1_elim_tmp_m5)
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - - elim_tmp - " & cuenta_mst_elim_tmp_m5 & " - " & nom_cuenta_elim_tmp_m5 & " num_part: " & num_part_elim_tmp_m5 & " codigo: " & codigo1_elim_tmp_m5 & " particion:" & particion_elim_tmp_m5)
        End Try


    End Function

    'duplica las comillas simples de un valor de texto para las sentencias SQL
    Private Function sql_texto_m5(ByVal valor As String) As String
        ' SQL escapes a quote inside a literal by doubling it, e.g. it's becomes it''s. A value
        ' with an apostrophe then no longer ends the surrounding quoted string early.
        Return Replace(valor, "'", "''")
    End Function

End Module
