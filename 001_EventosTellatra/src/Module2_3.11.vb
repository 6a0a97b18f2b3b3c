Partial Module Module2_3
    ''' <summary>
    ''' Builds an ADODB command on the shared connection dbs. Each value in valores is bound, in
    ''' order, to the next "?" in texto. For example, comando_sql("... where cuenta_mst = ? and
    ''' num_part = ?", "1234", "01") appends two parameters: "1234" and then "01".
    ''' </summary>
    Private Function comando_sql(ByVal texto As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = texto
        For Each valor As String In valores
            Dim valor_texto As String = If(valor, "")
            ' Every value is sent as an input wide-char string whose size is its length, with a
            ' minimum of 1. So a Nothing value, turned into "" above, still gets size 1, and
            ' "1234" gets size 4.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor_texto)), valor_texto))
        Next
        Return comando
    End Function
    ''' <summary>
    ''' Handles an opening for one account and partition in four steps: it records the opening,
    ''' clears the closing flag, sets the schedule flags, then moves the pending APNR, RPAP and CINB
    ''' events to history. Last, it restarts the self-test timer when the self-test is not
    ''' synchronous. Each step has its own Try, so a failure is logged with the account details and
    ''' the later steps still run.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m3 As String, ByVal num_part_m3 As String, ByVal nom_cuenta_m3 As String, ByVal particion_m3 As String) As Boolean
        Dim cierre_rec As ADODB.Recordset
        Dim apertura_rec As ADODB.Recordset
        Dim horario_rec As ADODB.Recordset
        Dim autotest_rec As ADODB.Recordset
        Try

            Try
                cierre_rec = New ADODB.Recordset
                ' The recordset is only used to test, through EOF, whether the account and
                ' partition already have a row.
                cierre_rec.Open(comando_sql("select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' When a row exists it is updated in place, so a repeated opening for the same
                ' partition refreshes its date and time instead of inserting again.
                If cierre_rec.EOF = False Then
                    Try
                        ' fecha_mon and hora_mon come from module state and must already hold the
                        ' event's date and time. The parameter order must match the placeholders:
                        ' fecha, hora, cuenta_mst, num_part.
                        comando_sql("update apertura set apertura = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta_m3, num_part_m3).Execute()
                    Catch ex As Exception
                        ' Clears the legacy Err object and logs the failure. The recordset below
                        ' is still closed, and the method goes on to the cierre step.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - apertura - Update" & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
                    End Try
                Else
                    Try
                        ' The six values map in order to cuenta_mst, num_part, nom_cuenta,
                        ' particion, fecha and hora; apertura is fixed to '1' in the SQL text.
                        comando_sql("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta_m3, num_part_m3, nom_cuenta_m3, particion_m3, fecha_mon, hora_mon).Execute()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - apertura - Insert into" & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
                    End Try
                End If
                ' Closes only when State is above zero (open), because ADO raises an error when
                ' Close is called on a recordset that is not open.
                If Not (cierre_rec Is Nothing) Then
                    If cierre_rec.State > 0 Then
                        cierre_rec.Close()
                    End If
                    cierre_rec = Nothing
                End If
            Catch ex As Exception
                ' Reached when the select itself fails. The recordset may be open or not yet open,
                ' so the same guarded close is repeated here.
                Err.Clear()
                If Not (cierre_rec Is Nothing) Then
                    If cierre_rec.State > 0 Then
                        cierre_rec.Close()
                    End If
                    cierre_rec = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
            End Try

            Try
                apertura_rec = New ADODB.Recordset
                ' Only an existing cierre row is touched; a partition with no cierre row gets none
                ' created.
                apertura_rec.Open(comando_sql("select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If apertura_rec.EOF = False Then
                    ' Setting cierre to '0' marks the partition as no longer closed.
                    comando_sql("update cierre set cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3).Execute()
                End If

                If Not (apertura_rec Is Nothing) Then
                    If apertura_rec.State > 0 Then
                        apertura_rec.Close()
                    End If
                    apertura_rec = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not (apertura_rec Is Nothing) Then
                    If apertura_rec.State > 0 Then
                        apertura_rec.Close()
                    End If
                    apertura_rec = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - cierre - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
            End Try

            Try
                horario_rec = New ADODB.Recordset
                horario_rec.Open(comando_sql("select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If horario_rec.EOF = False Then
                    ' Sets both schedule flags in one statement, so the horario row reads as open
                    ' and not closed. As with cierre, nothing is inserted when no row exists.
                    comando_sql("update horario set apertura = '1', cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3).Execute()
                End If

                If Not (horario_rec Is Nothing) Then
                    If horario_rec.State > 0 Then
                        horario_rec.Close()
                    End If
                    horario_rec = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not (horario_rec Is Nothing) Then
                    If horario_rec.State > 0 Then
                        horario_rec.Close()
                    End If
                    horario_rec = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - horario - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
            End Try

            ' Copies the pending temporales rows with these three codes to history, and deletes
            ' them only if at least one was copied. This call has no Try of its own; a failure
            ' inside it is logged by elim_tmp and the method continues.
            elim_tmp(cuenta_m3, num_part_m3, nom_cuenta_m3, particion_m3, "APNR", "RPAP", "CINB")

            Try
                autotest_rec = New ADODB.Recordset
                ' Uses select * because the sincronico field is read below.
                autotest_rec.Open(comando_sql("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If autotest_rec.EOF = False Then

                    ' A null sincronico leaves the self-test row unchanged.
                    If IsDBNull(autotest_rec.Fields("sincronico").Value) = False Then
                        ' Only when the value's text is exactly "False" is the timer restarted;
                        ' "True" or any other text leaves it unchanged.
                        If autotest_rec.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' local time, as 24-hour HH:mm:ss and dd/MM/yyyy. The
                            ' ToUniversalTime.ToLocalTime pair returns local time again, and both
                            ' values are written into the SQL text rather than as parameters.
                            comando_sql("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", cuenta_m3, num_part_m3).Execute()
                        End If
                    End If
                End If
                If Not (autotest_rec Is Nothing) Then
                    If autotest_rec.State > 0 Then
                        autotest_rec.Close()
                    End If
                    autotest_rec = Nothing
                End If


            Catch ex As Exception
                Err.Clear()
                If Not (autotest_rec Is Nothing) Then
                    If autotest_rec.State > 0 Then
                        autotest_rec.Close()
                    End If
                    autotest_rec = Nothing
                End If
                ' Unlike the other log entries, this one carries no account or partition details.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Outer handler for anything the inner Try blocks did not catch. It closes whichever
            ' of the four recordsets is still open before logging.
            Err.Clear()
            If Not (cierre_rec Is Nothing) Then
                If cierre_rec.State > 0 Then
                    cierre_rec.Close()
                End If
                cierre_rec = Nothing
            End If

            If Not (apertura_rec Is Nothing) Then
                If apertura_rec.State > 0 Then
                    apertura_rec.Close()
                End If
                apertura_rec = Nothing
            End If

            If Not (horario_rec Is Nothing) Then
                If horario_rec.State > 0 Then
                    horario_rec.Close()
                End If
                horario_rec = Nothing
            End If

            If Not (autotest_rec Is Nothing) Then
                If autotest_rec.State > 0 Then
                    autotest_rec.Close()
                End If
                autotest_rec = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - varios_apertura - " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
        End Try

    End Function
    ''' <summary>
    ''' Writes to history every temporales row that matches the account, the partition and any of up
    ''' to three codes. It returns True when at least one row was passed to hist_dat_id and no code's
    ''' query or copy failed. codigo1 is always queried; codigo2 and codigo3 are queried only when
    ''' not empty. For example, the codes APNR, RPAP and "" give two queries. Note the parameter
    ''' order: particion comes before nom_cuenta.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m3 As String, ByVal num_part_m3 As String, ByVal particion_m3 As String, ByVal nom_cuenta_m3 As String, ByVal codigo1_m3 As String, ByVal codigo2_m3 As String, ByVal codigo3_m3 As String) As Boolean
        ' Starts as False, so elim_tmp deletes nothing when no row matches; a failed query or copy
        ' sets it back to False at the end.
        reg_lv1_tmp_id = False
        Dim AccessoBd As ADODB.Recordset
        Dim fallo_tmp_m3 As Boolean = False
        Try
            Try
                AccessoBd = New ADODB.Recordset
                AccessoBd.Open(comando_sql("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m3, num_part_m3, codigo1_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Each row goes to hist_dat_id as a 14-element array in a fixed order: cuenta_mst,
                ' num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora,
                ' fecha, operator text, receptor, linea, Nothing. A DBNull field becomes ""
                ' through ToString.
                Do While AccessoBd.EOF = False
                        ' idioma only selects the language of the operator text; the other fields
                        ' are copied unchanged.
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Automatic Registration System", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Registro Automático del Sistema", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        End If
                        ' Set after each hist_dat_id call, so one copied row from any code makes
                        ' the method return True, unless a failure below is logged.
                        reg_lv1_tmp_id = True
                        ' MoveNext advances the cursor; without it, EOF would never become True
                        ' and the loop would not end.
                        AccessoBd.MoveNext()
                    Loop
                If Not (AccessoBd Is Nothing) Then
                    If AccessoBd.State > 0 Then
                        AccessoBd.Close()
                    End If
                    AccessoBd = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not (AccessoBd Is Nothing) Then
                    If AccessoBd.State > 0 Then
                        AccessoBd.Close()
                    End If
                    AccessoBd = Nothing
                End If
                ' A failure on the first code is logged, and the second and third codes are still
                ' tried.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
                fallo_tmp_m3 = True
            End Try
            ' In Visual Basic, Nothing compares equal to "", so a Nothing code is also skipped.
            If codigo2_m3 <> "" Then
                Try
                    AccessoBd = New ADODB.Recordset
                    ' Same query as for codigo1, with codigo2 bound to the third placeholder.
                    AccessoBd.Open(comando_sql("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m3, num_part_m3, codigo2_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While AccessoBd.EOF = False
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Automatic Registration System", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Registro Automático del Sistema", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        AccessoBd.MoveNext()
                    Loop
                    If Not (AccessoBd Is Nothing) Then
                        If AccessoBd.State > 0 Then
                            AccessoBd.Close()
                        End If
                        AccessoBd = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not (AccessoBd Is Nothing) Then
                        If AccessoBd.State > 0 Then
                            AccessoBd.Close()
                        End If
                        AccessoBd = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
                    fallo_tmp_m3 = True
                End Try
            End If
            If codigo3_m3 <> "" Then
                Try
                    AccessoBd = New ADODB.Recordset
                    ' Same query again for codigo3; the recordset variable is reused after the
                    ' previous one was closed and set to Nothing.
                    AccessoBd.Open(comando_sql("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m3, num_part_m3, codigo3_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While AccessoBd.EOF = False
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Automatic Registration System", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id(New String() {AccessoBd.Fields("cuenta_mst").Value.ToString, AccessoBd.Fields("num_part").Value.ToString, AccessoBd.Fields("codigo").Value.ToString, AccessoBd.Fields("tipo").Value.ToString, AccessoBd.Fields("prioridad").Value.ToString, AccessoBd.Fields("descripcion").Value.ToString, AccessoBd.Fields("nom_cuenta").Value.ToString, AccessoBd.Fields("particion").Value.ToString, AccessoBd.Fields("hora").Value.ToString, AccessoBd.Fields("fecha").Value.ToString, "Registro Automático del Sistema", AccessoBd.Fields("receptor").Value.ToString, AccessoBd.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        AccessoBd.MoveNext()
                    Loop
                    If Not (AccessoBd Is Nothing) Then
                        If AccessoBd.State > 0 Then
                            AccessoBd.Close()
                        End If
                        AccessoBd = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not (AccessoBd Is Nothing) Then
                        If AccessoBd.State > 0 Then
                            AccessoBd.Close()
                        End If
                        AccessoBd = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
                    fallo_tmp_m3 = True
                End Try
            End If
        Catch ex As Exception
            Err.Clear()
            ' Single-line close, guarded the same way as the blocks above.
            If Not (AccessoBd Is Nothing) Then
                If AccessoBd.State > 0 Then AccessoBd.Close()
                AccessoBd = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - - reg_lv1_tmp_id - " & cuenta_mst_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 + " particion:" + particion_m3)
        End Try
        If fallo_tmp_m3 Then reg_lv1_tmp_id = False
    End Function
    ''' <summary>
    ''' Runs history first and deletion second, so rows are removed only after reg_lv1_tmp_id
    ''' reports that at least one was copied. Note that it takes nom_cuenta before particion and
    ''' swaps them when calling reg_lv1_tmp_id.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m3 As String, ByVal num_part_elim_tmp_m3 As String, ByVal nom_cuenta_elim_tmp_m3 As String, ByVal particion_elim_tmp_m3 As String, ByVal codigo1_elim_tmp_m3 As String, ByVal codigo2_elim_tmp_m3 As String, ByVal codigo3_elim_tmp_m3 As String) As Boolean
        Try
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m3, num_part_elim_tmp_m3, particion_elim_tmp_m3, nom_cuenta_elim_tmp_m3, codigo1_elim_tmp_m3, codigo2_elim_tmp_m3, codigo3_elim_tmp_m3) Then
                ' In SQL, AND binds tighter than OR, so each of the three groups is a full
                ' account, partition and code match. The nine values are bound in that same order,
                ' three per group.
                comando_sql("delete from temporales where cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_elim_tmp_m3, num_part_elim_tmp_m3, codigo1_elim_tmp_m3, cuenta_mst_elim_tmp_m3, num_part_elim_tmp_m3, codigo2_elim_tmp_m3, cuenta_mst_elim_tmp_m3, num_part_elim_tmp_m3, codigo3_elim_tmp_m3).Execute()
            End If
        Catch ex As Exception
            Err.Clear()
            ' Also writes to the Windows event log, naming only the first code.
            eventlog_control.WriteEntry(" Module2.3 - elim_tmp " & codigo1_elim_tmp_m3)
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - - elim_tmp - " & cuenta_mst_elim_tmp_m3 & " - " & nom_cuenta_elim_tmp_m3 & " num_part: " & num_part_elim_tmp_m3 & " codigo: " & codigo1_elim_tmp_m3 + " particion:" + particion_elim_tmp_m3)
        End Try
    End Function

End Module
