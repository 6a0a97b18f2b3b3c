' Marks an account partition as open in the database and moves its pending event rows with certain
' codes into history. varios_apertura sets the apertura flag by updating an existing row or
' inserting one, clears the cierre flag, sets the horario flags, and calls elim_tmp for the codes
' "APNR", "RPAP" and "CINB". It then restarts the autotest timer for tests not flagged as
' synchronous. elim_tmp calls reg_lv1_tmp_id to copy matching temporales rows to history and
' deletes those rows only when that call returns True. Every SQL statement goes through the shared
' dbs connection, with text values passed through texto_sql, and each step logs its own errors
' with errors_log and lets the later steps run.
Imports System.Data.OleDb
Imports System.Math
Partial Module Module2_2
    ''' <summary>
    ''' Doubling each single quote keeps a value inside one SQL string literal; for example a'b
    ''' becomes a''b, which the database reads back as a'b.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function
    ''' <summary>
    ''' The apertura, cierre, horario and autotest steps each run in their own Try, and elim_tmp
    ''' catches its own errors, so a failure in one table is logged and the following tables are
    ''' still updated. The outer Catch handles anything that escapes those blocks and closes
    ''' whichever recordsets are still open.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String) As Boolean
        ' All four recordsets start as Nothing before any Try, so every Catch can test each one
        ' and close only those that were actually created.
        Dim rs As ADODB.Recordset = Nothing
        Dim rs_cierre As ADODB.Recordset = Nothing
        Dim rs_horario2 As ADODB.Recordset = Nothing
        Dim rs_autotest As ADODB.Recordset = Nothing
        Try
            Try
                rs = New ADODB.Recordset()
                ' The recordset is only used to check whether the row exists, to choose between
                ' update and insert.
                rs.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' EOF is False when at least one row matches the account and partition. In that
                ' case the existing row gets apertura '1' and the current fecha_mon and hora_mon
                ' values, and its nom_cuenta and particion are left unchanged. Otherwise a new row
                ' is inserted that also stores the account name and partition.
                If rs.EOF <> True Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the legacy Err object. The exception is logged with the
                        ' account details, and the method carries on to the cierre step.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Update" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                Else 'Fin cuando NO encuentra registro en apertura
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & texto_sql(cuenta_m2) & "','" & texto_sql(num_part_m2) & "','1','" & texto_sql(nom_cuenta_m2) & "','" & texto_sql(particion_m2) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Insert into" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                End If ' Fin cuando encuentra registro en apertura
                ' Close is called only when State is above zero, meaning the recordset is open.
                ' Setting the reference to Nothing afterwards keeps the outer Catch from closing
                ' it a second time.
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                ' If Open itself threw, rs exists but its State is still zero, so only the
                ' reference is dropped.
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            Try
                rs_cierre = New ADODB.Recordset
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Only existing cierre rows are reset to '0'. Unlike apertura, no cierre row is
                ' created when none matches.
                If rs_cierre.EOF <> True Then
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'")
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
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            Try
                rs_horario2 = New ADODB.Recordset
                rs_horario2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Matching horario rows get apertura '1' and cierre '0' in one statement, which
                ' mirrors the two tables above. No horario row is inserted when none exists.
                If rs_horario2.EOF <> True Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'")
                End If
                If Not rs_horario2 Is Nothing Then
                    If rs_horario2.State > 0 Then
                        rs_horario2.Close()
                    End If
                    rs_horario2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_horario2 Is Nothing Then
                    If rs_horario2.State > 0 Then
                        rs_horario2.Close()
                    End If
                    rs_horario2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            ' Pending temporales rows for this account and partition with codes "APNR", "RPAP" or
            ' "CINB" are copied to history and then deleted. The call is outside any inner Try
            ' because elim_tmp catches its own errors.
            elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "APNR", "RPAP", "CINB")
            Try
                rs_autotest = New ADODB.Recordset
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_autotest.EOF <> True Then
                    ' A null sincronico leaves the row unchanged, because the check for "False"
                    ' below is skipped.
                    If Not IsDBNull((rs_autotest.Fields("sincronico").Value)) Then
                        ' The Boolean field is compared through its text form. Only the text
                        ' "False" triggers the reset; "True" or any other value leaves the
                        ' autotest row as it is.
                        If (rs_autotest.Fields("sincronico").Value.ToString = "False") Then
                            ' For a non-synchronous test, temp1 goes back to '0' and hor_ini and
                            ' fecha take the current local time as HH:mm:ss and day-first
                            ' dd/MM/yyyy. Converting to universal time and then back to local
                            ' gives the same local clock time as Now.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "'")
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
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - autotest")
            End Try
        Catch ex As Exception
            ' This cleanup repeats the per-step cleanup for all four recordsets. A recordset that
            ' a step already closed and set to Nothing is skipped here.
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If Not rs_cierre Is Nothing Then
                If rs_cierre.State > 0 Then
                    rs_cierre.Close()
                End If
                rs_cierre = Nothing
            End If
            If Not rs_horario2 Is Nothing Then
                If rs_horario2.State > 0 Then
                    rs_horario2.Close()
                End If
                rs_horario2 = Nothing
            End If
            If Not rs_autotest Is Nothing Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
    End Function
    ''' <summary>
    ''' Copies every pending row for the account and partition whose code matches any of the three
    ''' codes into history with a system note. Returns True if at least one row was copied for any
    ''' code, and False when none matched or when any code's copy failed.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m2 As String, ByVal num_part_m2 As String, ByVal particion_m2 As String, ByVal nom_cuenta_m2 As String, _
                                    ByVal codigo1_m2 As String, ByVal codigo2_m2 As String, ByVal codigo3_m2 As String) As Boolean
        reg_lv1_tmp_id = False
        Dim rs As ADODB.Recordset = Nothing
        ' fallo_tmp_m2 records a failure in any of the three code passes. It is checked at the end
        ' so that a partial copy returns False, and elim_tmp then leaves the pending rows in
        ' place.
        Dim fallo_tmp_m2 As Boolean = False
        Try
            Try
                rs = New ADODB.Recordset
                ' Every column is selected because the loop passes most of them on to hist_dat_id.
                rs.Open("select * from temporales where cuenta_mst = '" & texto_sql(cuenta_mst_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "' and codigo = '" & texto_sql(codigo1_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do Until rs.EOF
                    ' When idioma is "English" the history note is in English; any other value
                    ' gives the Spanish note. The two arrays differ only in that element.
                    If idioma = "English" Then
                        ' hist_dat_id receives a 14-element array in a fixed order: account,
                        ' partition, code, type, priority, description, account name, particion,
                        ' time, date, the system note, receptor, linea, and finally Nothing.
                        ' Changing the order would shift every field it reads.
                        hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' The result is set to True inside the loop, so it becomes True only when at
                    ' least one row was copied.
                    reg_lv1_tmp_id = True
                    rs.MoveNext()
                Loop
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                ' Recording the failure, rather than returning at once, lets the code 2 and code 3
                ' passes still run.
                fallo_tmp_m2 = True
            End Try
            ' Codes 2 and 3 are optional, and an empty string skips that pass. Code 1 is always
            ' queried.
            If codigo2_m2 <> "" Then
                Try
                    ' rs can be reused here because the previous pass has already closed it and
                    ' set it to Nothing.
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & texto_sql(cuenta_mst_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "' and codigo = '" & texto_sql(codigo2_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do Until rs.EOF
                        If idioma = "English" Then
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                End Try
            End If

            ' The code 3 pass repeats the code 1 and code 2 passes and shares the same result and
            ' failure flag.
            If codigo3_m2 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & texto_sql(cuenta_mst_m2) & "' and num_part = '" & texto_sql(num_part_m2) & "' and codigo = '" & texto_sql(codigo3_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do Until rs.EOF
                        If idioma = "English" Then
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs.MoveNext()
                    Loop
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                End Try
            End If
        Catch ex As Exception
            ' This Catch catches errors raised outside the three inner blocks. It closes rs if a
            ' pass left it open and logs the account details.
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
        ' This check runs last, so any recorded failure overrides a True set by rows copied in
        ' another pass.
        If fallo_tmp_m2 Then reg_lv1_tmp_id = False
    End Function
    ''' <summary>
    ''' Rows are deleted only after reg_lv1_tmp_id returns True. If no rows matched or any copy pass
    ''' failed, the temporales rows stay in place for a later call.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m2 As String, ByVal num_part_elim_tmp_m2 As String, ByVal nom_cuenta_elim_tmp_m2 As String, ByVal particion_elim_tmp_m2 As String, _
                              ByVal codigo1_elim_tmp_m2 As String, ByVal codigo2_elim_tmp_m2 As String, ByVal codigo3_elim_tmp_m2 As String) As Boolean
        Try
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m2, num_part_elim_tmp_m2, particion_elim_tmp_m2, nom_cuenta_elim_tmp_m2, codigo1_elim_tmp_m2, codigo2_elim_tmp_m2, codigo3_elim_tmp_m2) = True Then
                ' AND binds tighter than OR, so the WHERE clause is three groups joined by OR.
                ' Each group matches the account, the partition and one of the three codes.
                dbs.Execute("delete from temporales where cuenta_mst = '" & texto_sql(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & texto_sql(num_part_elim_tmp_m2) & "' and codigo = '" & texto_sql(codigo1_elim_tmp_m2) & "' or cuenta_mst = '" & texto_sql(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & texto_sql(num_part_elim_tmp_m2) & "' and codigo = '" & texto_sql(codigo2_elim_tmp_m2) & "' or cuenta_mst = '" & texto_sql(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & texto_sql(num_part_elim_tmp_m2) & "' and codigo = '" & texto_sql(codigo3_elim_tmp_m2) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' A short entry with only code 1 goes to the event log before the detailed message
            ' goes to errors_log.
            eventlog_control.WriteEntry(" Module2.2 - elim_tmp " & codigo1_elim_tmp_m2)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - elim_tmp - " & cuenta_mst_elim_tmp_m2 & " - " & nom_cuenta_elim_tmp_m2 & " num_part: " & num_part_elim_tmp_m2 & " codigo: " & codigo1_elim_tmp_m2 & " particion:" & particion_elim_tmp_m2)
        End Try
    End Function
End Module
