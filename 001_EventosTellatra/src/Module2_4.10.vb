Imports ADODB
Module Module2_4
    Private Function sql_str(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function
    ''' <summary>
    ''' Handles an opening for one account partition in a fixed order: mark apertura, clear the
    ''' cierre flag, set the horario flags, move pending temporales rows into history, then restart
    ''' the autotest timer. Each step has its own Try, so a failure is logged with the account
    ''' details and the next step still runs.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String) As Boolean
        ' All four recordsets are declared at method level so the outer catch can close whichever
        ' one is still open.
        Dim rs_apertura, rs_cierre, rs_horario, rs_autotest As Recordset

        ' The outer Try catches anything the per-step handlers let through and then closes every
        ' recordset that is still open.
        Try

            Try
                rs_apertura = New Recordset
                ' Read-only existence check: only whether a row exists for this cuenta_mst and
                ' num_part is used, not its contents.
                rs_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Upsert: an existing row is updated in place, otherwise a new one is inserted, so
                ' this step never adds a second row for a pair it has just found.
                If rs_apertura.EOF = False Then
                    Try
                        ' Sets the flag to '1' and stamps fecha_mon and hora_mon; nom_cuenta and
                        ' particion are written only on insert, so an existing row keeps its
                        ' stored name and partition.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_str(fecha_mon) & "', hora = '" & sql_str(hora_mon) & "' where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'")
                    Catch ex As Exception
                        ' A failed write is logged here and does not reach the catch below, so the
                        ' recordset is still closed normally and the later steps still run.
                        Err.Clear()
                        ' The log context carries account, name, partition number and partition so
                        ' a failed write can be traced to the exact partition.
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - apertura - Update" & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    End Try
                Else
                    Try
                        ' A new row also stores the account name and partition, which the update
                        ' branch leaves untouched.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_str(cuenta_m4) & "','" & sql_str(num_part_m4) & "','1','" & sql_str(nom_cuenta_m4) & "','" & sql_str(particion_m4) & "','" & sql_str(fecha_mon) & "','" & sql_str(hora_mon) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - apertura - Insert into" & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    End Try
                End If
                ' A State above zero means the recordset is not closed; it is closed before
                ' release because calling Close on an already closed recordset would raise.
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                ' Reached when the select or the close fails; the recordset may be open or may
                ' never have opened, hence both checks.
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_cierre = New Recordset
                ' Unlike apertura, cierre is only updated when a row already exists; a partition
                ' with no cierre row is left without one.
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_cierre.EOF = False Then
                    ' Clears the closing flag so the partition no longer reads as closed after
                    ' this opening.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'")
                End If
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - cierre - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_horario = New Recordset
                ' Same existence check as for cierre; horario is also update-only.
                rs_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_horario.EOF = False Then
                    ' Sets both horario flags in one statement, apertura to '1' and cierre to '0'.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'")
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
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - horario - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            ' Runs after the three flag updates; elim_tmp handles its own failures, so the
            ' autotest step below still runs.
            elim_tmp(cuenta_m4, num_part_m4, nom_cuenta_m4, particion_m4, "APNR", "RPAP", "CINB") 'eliminar APNR, RPAP y CINB de Temporales

            Try
                rs_autotest = New Recordset
                ' Selects all columns because the sincronico column is read below.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_autotest.EOF = False Then
                    ' A null sincronico skips the reset; only a value whose text is "False"
                    ' restarts the timer, so a row reading "True" is left alone.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the count by setting temp1 to '0' and stamping the current
                            ' local time and date, for example 2:05:09 PM becomes 14:05:09, with
                            ' the date as day/month/four-digit year. These formatted values
                            ' contain no quotes, so they are not passed through sql_str.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_str(cuenta_m4) & "' and num_part = '" & sql_str(num_part_m4) & "'")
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
                ' Unlike the other handlers, this log line carries no account details.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - autotest")
            End Try
        Catch ex As Exception
            ' Last-resort handler: closes any of the four recordsets still holding an open cursor
            ' before logging.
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
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
        End Try
    End Function
    ''' <summary>
    ''' Copies every temporales row of this account partition whose codigo matches one of up to
    ''' three codes into history through hist_dat_id, each with an automatic-registration note in
    ''' the language chosen by idioma. Returns True once at least one row has been copied, and False
    ''' when nothing matched or any lookup or copy failed. Rows are only read here; elim_tmp deletes
    ''' them afterwards.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m4 As String, ByVal num_part_m4 As String, ByVal particion_m4 As String, ByVal nom_cuenta_m4 As String, ByVal codigo1_m4 As String, ByVal codigo2_m4 As String, ByVal codigo3_m4 As String) As Boolean
        ' Starts False so a call that copies nothing reports that there is nothing to delete.
        reg_lv1_tmp_id = False
        Dim rs_tmp As Recordset
        Dim fallo_tmp_m4 As Boolean = False
        Try
            Try
                rs_tmp = New Recordset
                ' The first code is always queried, even when it is empty; the second and third
                ' are skipped when empty.
                rs_tmp.Open("select * from temporales where cuenta_mst = '" & sql_str(cuenta_mst_m4) & "' and num_part = '" & sql_str(num_part_m4) & "' and codigo = '" & sql_str(codigo1_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Each row passes fourteen values in a fixed order ending with Nothing, and a null
                ' column becomes an empty string through DBNull's ToString. The positions must
                ' match what hist_dat_id reads, so all six copies of this array have to change
                ' together.
                Do While Not rs_tmp.EOF
                    ' Any value of idioma other than "English" gets the Spanish note.
                    If idioma = "English" Then
                        Call hist_dat_id(New String() { _
                                rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                "Automatic Registration System", _
                                rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                    Else
                        Call hist_dat_id(New String() { _
                                rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                "Registro Automático del Sistema", _
                                rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Set once per copied row; a failure on any code sets it back to False at the
                    ' end, so nothing is deleted.
                    reg_lv1_tmp_id = True
                    rs_tmp.MoveNext()
                Loop
                If Not rs_tmp Is Nothing Then
                    If rs_tmp.State > 0 Then
                        rs_tmp.Close()
                    End If
                    rs_tmp = Nothing
                End If
            Catch ex As Exception
                ' A failure on one code is logged and the method carries on with the next code;
                ' the result is then False.
                Err.Clear()
                If Not rs_tmp Is Nothing Then
                    If rs_tmp.State > 0 Then
                        rs_tmp.Close()
                    End If
                    rs_tmp = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                fallo_tmp_m4 = True
            End Try

            ' Same copy for the second code, run only when one was given.
            If codigo2_m4 <> "" Then
                Try
                    rs_tmp = New Recordset
                    rs_tmp.Open("select * from temporales where cuenta_mst = '" & sql_str(cuenta_mst_m4) & "' and num_part = '" & sql_str(num_part_m4) & "' and codigo = '" & sql_str(codigo2_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rs_tmp.EOF
                        If idioma = "English" Then
                            Call hist_dat_id(New String() { _
                                    rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                    rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                    rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                    rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                    rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                    "Automatic Registration System", _
                                    rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id(New String() { _
                                    rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                    rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                    rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                    rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                    rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                    "Registro Automático del Sistema", _
                                    rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_tmp.MoveNext()
                    Loop
                    If Not rs_tmp Is Nothing Then
                        If rs_tmp.State > 0 Then
                            rs_tmp.Close()
                        End If
                        rs_tmp = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_tmp Is Nothing Then
                        If rs_tmp.State > 0 Then
                            rs_tmp.Close()
                        End If
                        rs_tmp = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    fallo_tmp_m4 = True
                End Try
            End If

            ' Same copy for the third code, again only when one was given.
            If codigo3_m4 <> "" Then
                Try
                    rs_tmp = New Recordset
                    rs_tmp.Open("select * from temporales where cuenta_mst = '" & sql_str(cuenta_mst_m4) & "' and num_part = '" & sql_str(num_part_m4) & "' and codigo = '" & sql_str(codigo3_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rs_tmp.EOF
                        If idioma = "English" Then
                            Call hist_dat_id(New String() { _
                                    rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                    rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                    rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                    rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                    rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                    "Automatic Registration System", _
                                    rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id(New String() { _
                                    rs_tmp.Fields("cuenta_mst").Value.ToString, rs_tmp.Fields("num_part").Value.ToString, _
                                    rs_tmp.Fields("codigo").Value.ToString, rs_tmp.Fields("tipo").Value.ToString, _
                                    rs_tmp.Fields("prioridad").Value.ToString, rs_tmp.Fields("descripcion").Value.ToString, _
                                    rs_tmp.Fields("nom_cuenta").Value.ToString, rs_tmp.Fields("particion").Value.ToString, _
                                    rs_tmp.Fields("hora").Value.ToString, rs_tmp.Fields("fecha").Value.ToString, _
                                    "Registro Automático del Sistema", _
                                    rs_tmp.Fields("receptor").Value.ToString, rs_tmp.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_tmp.MoveNext()
                    Loop
                    If Not rs_tmp Is Nothing Then
                        If rs_tmp.State > 0 Then
                            rs_tmp.Close()
                        End If
                        rs_tmp = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_tmp Is Nothing Then
                        If rs_tmp.State > 0 Then
                            rs_tmp.Close()
                        End If
                        rs_tmp = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    fallo_tmp_m4 = True
                End Try
            End If

        Catch ex As Exception
            Err.Clear()
            If Not rs_tmp Is Nothing Then
                If rs_tmp.State > 0 Then
                    rs_tmp.Close()
                End If
                rs_tmp = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
        End Try
        If fallo_tmp_m4 Then reg_lv1_tmp_id = False
    End Function
    ''' <summary>
    ''' Moves temporales rows for up to three codes into history and then deletes them, but only
    ''' when reg_lv1_tmp_id reports at least one row copied; otherwise nothing is deleted.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m4 As String, ByVal num_part_elim_tmp_m4 As String, ByVal nom_cuenta_elim_tmp_m4 As String, ByVal particion_elim_tmp_m4 As String, ByVal codigo1_elim_tmp_m4 As String, ByVal codigo2_elim_tmp_m4 As String, ByVal codigo3_elim_tmp_m4 As String) As Boolean
        Try
            ' The copy always runs first and the delete depends on its result, so rows are removed
            ' only after hist_dat_id has been called for matching rows.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m4, num_part_elim_tmp_m4, particion_elim_tmp_m4, nom_cuenta_elim_tmp_m4, codigo1_elim_tmp_m4, codigo2_elim_tmp_m4, codigo3_elim_tmp_m4) = True Then
                ' AND binds tighter than OR, so the filter is three account-partition-code groups
                ' joined by OR. Called with APNR, RPAP and CINB, it removes rows of this account
                ' partition carrying any of those three codes in one statement.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_str(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_str(num_part_elim_tmp_m4) & "' and codigo = '" & sql_str(codigo1_elim_tmp_m4) & "' or cuenta_mst = '" & sql_str(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_str(num_part_elim_tmp_m4) & "' and codigo = '" & sql_str(codigo2_elim_tmp_m4) & "' or cuenta_mst = '" & sql_str(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_str(num_part_elim_tmp_m4) & "' and codigo = '" & sql_str(codigo3_elim_tmp_m4) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' Writes a short event log entry naming the first code before the fuller errors_log
            ' record.
            eventlog_control.WriteEntry(" Module2.4 - elim_tmp " & codigo1_elim_tmp_m4)
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - - elim_tmp - " & cuenta_mst_elim_tmp_m4 & " - " & nom_cuenta_elim_tmp_m4 & " num_part: " & num_part_elim_tmp_m4 & " codigo: " & codigo1_elim_tmp_m4 & " particion:" & particion_elim_tmp_m4)
        End Try
    End Function
End Module
