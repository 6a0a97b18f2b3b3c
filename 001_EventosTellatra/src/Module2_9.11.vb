Partial Module Module2_9
    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a single-quoted SQL literal: O'Neil
    ''' becomes O''Neil. Every query in this module passes its values through here before
    ''' concatenating them.
    ''' </summary>
    Private Function sql_m9(ByVal valor_m9 As String) As String
        Return Replace(valor_m9, "'", "''")
    End Function
    ''' <summary>
    ''' Runs four independent steps for one account partition, each in its own Try so that a failure
    ''' in one is logged and the next still runs: record the opening in apertura, clear the closing
    ''' flag in cierre, mark the schedule in horario, then hand pending events to elim_tmp and
    ''' restart the autotest timer. The return value is never assigned, so the caller always gets
    ''' the Boolean default.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m9 As String, ByVal num_part_m9 As String, ByVal nom_cuenta_m9 As String, ByVal particion_m9 As String) As Boolean
        Dim dbs_m9Error As ADODB.Recordset
        Dim dbs_m9 As ADODB.Recordset
        Dim dbs_m9Comand As ADODB.Recordset
        Dim dbs_m9Autotest As ADODB.Recordset
        Try
            Dim RegAffected As Object
            Try
                dbs_m9Error = New ADODB.Recordset
                ' The recordset is used only to test whether a row exists for this account and
                ' partition.
                dbs_m9Error.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An existing row is updated in place and a missing one is inserted, so apertura
                ' ends up with one opening row per account and partition. The row carries the date
                ' and time held in fecha_mon and hora_mon.
                If dbs_m9Error.EOF = False Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_m9(fecha_mon) & "', hora = '" & sql_m9(hora_mon) & "' where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", RegAffected)
                    Catch ex As Exception
                        ' A failed update is logged and swallowed, so the cierre, horario and
                        ' autotest steps below still run.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - apertura - Update" & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    End Try
                Else
                    Try
                        ' Only the insert writes nom_cuenta and particion. An existing row keeps
                        ' the name and partition it was created with.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_m9(cuenta_m9) & "','" & sql_m9(num_part_m9) & "','1','" & sql_m9(nom_cuenta_m9) & "','" & sql_m9(particion_m9) & "','" & sql_m9(fecha_mon) & "','" & sql_m9(hora_mon) & "')", RegAffected)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - apertura - Insert into" & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    End Try
                End If
                ' A recordset is closed only while its State is non-zero, meaning open, and the
                ' reference is then dropped. The same pattern repeats in each Catch so that the
                ' recordset is released whether or not the step failed.
                If dbs_m9Error Is Nothing = False Then
                    If dbs_m9Error.State > 0 Then
                        dbs_m9Error.Close()
                    End If
                    dbs_m9Error = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If dbs_m9Error Is Nothing = False Then
                    If dbs_m9Error.State > 0 Then
                        dbs_m9Error.Close()
                    End If
                    dbs_m9Error = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            Try
                dbs_m9 = New ADODB.Recordset
                ' cierre is only updated, never inserted. An account with no cierre row is left
                ' without one.
                dbs_m9.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If dbs_m9.EOF = False Then
                    ' Resets the closing flag to '0' because the partition is now open.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", RegAffected)
                End If
                If dbs_m9 Is Nothing = False Then
                    If dbs_m9.State > 0 Then
                        dbs_m9.Close()
                    End If
                    dbs_m9 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If dbs_m9 Is Nothing = False Then
                    If dbs_m9.State > 0 Then
                        dbs_m9.Close()
                    End If
                    dbs_m9 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - cierre - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            Try
                dbs_m9Comand = New ADODB.Recordset
                dbs_m9Comand.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The schedule row gets apertura '1' and cierre '0' together, so the two flags
                ' agree after an opening.
                If dbs_m9Comand.EOF = False Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", RegAffected)
                End If
                If dbs_m9Comand Is Nothing = False Then
                    If dbs_m9Comand.State > 0 Then
                        dbs_m9Comand.Close()
                    End If
                    dbs_m9Comand = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If dbs_m9Comand Is Nothing = False Then
                    If dbs_m9Comand.State > 0 Then
                        dbs_m9Comand.Close()
                    End If
                    dbs_m9Comand = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - horario - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            ' Passes account, partition number, name and partition in that order, which is the
            ' order elim_tmp expects. elim_tmp swaps name and partition before calling
            ' reg_lv1_tmp_id. The three codes select which pending temporales rows are copied to
            ' history and then deleted.
            elim_tmp(cuenta_m9, num_part_m9, nom_cuenta_m9, particion_m9, "APNR", "RPAP", "CINB")
            Try
                dbs_m9Autotest = New ADODB.Recordset
                ' All columns are read because sincronico is checked. The row itself is not
                ' edited; the change goes through a separate UPDATE.
                dbs_m9Autotest.Open("select * from autotest where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If dbs_m9Autotest.EOF = False Then
                    ' A null sincronico skips the reset. A non-null value resets the timer only
                    ' when its text is exactly "False", which is how a false Boolean column
                    ' prints. Any other value, such as "True" or "0", leaves the autotest
                    ' untouched.
                    If IsDBNull(dbs_m9Autotest.Fields("sincronico").Value) = False Then
                        If (dbs_m9Autotest.Fields("sincronico").Value).ToString = "False" Then
                            ' Restarts the self-test period: temp1 goes back to '0' and hor_ini
                            ' and fecha take the current local time. The conversion to UTC and
                            ' back returns local time again. At 14:05:09, hor_ini becomes
                            ' '14:05:09' and fecha uses the dd/MM/yyyy pattern.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_m9(cuenta_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "'", RegAffected)
                        End If
                    End If
                End If
                If dbs_m9Autotest Is Nothing = False Then
                    If dbs_m9Autotest.State > 0 Then
                        dbs_m9Autotest.Close()
                    End If
                    dbs_m9Autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If dbs_m9Autotest Is Nothing = False Then
                    If dbs_m9Autotest.State > 0 Then
                        dbs_m9Autotest.Close()
                    End If
                    dbs_m9Autotest = Nothing
                End If
                ' Unlike the other steps, this log entry carries no account or partition details.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - autotest")
            End Try
        Catch ex As Exception
            ' Each step catches its own errors, so this outer handler only sees failures between
            ' them. It still closes all four recordsets, because any of them may be open at that
            ' point.
            Err.Clear()
            If dbs_m9Error Is Nothing = False Then
                If dbs_m9Error.State > 0 Then
                    dbs_m9Error.Close()
                End If
                dbs_m9Error = Nothing
            End If
            If dbs_m9 Is Nothing = False Then
                If dbs_m9.State > 0 Then
                    dbs_m9.Close()
                End If
                dbs_m9 = Nothing
            End If
            If dbs_m9Comand Is Nothing = False Then
                If dbs_m9Comand.State > 0 Then
                    dbs_m9Comand.Close()
                End If
                dbs_m9Comand = Nothing
            End If
            If dbs_m9Autotest Is Nothing = False Then
                If dbs_m9Autotest.State > 0 Then
                    dbs_m9Autotest.Close()
                End If
                dbs_m9Autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - varios_apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
        End Try
    End Function
    ''' <summary>
    ''' Copies every temporales row of this account and partition whose codigo matches one of up to
    ''' three codes into history through hist_dat_id. It returns True if at least one row was handed
    ''' over and no code failed. Example: two rows for the first code, an empty second code and no rows for the third
    ''' code give two history calls and True.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m9 As String, ByVal num_part_m9 As String, ByVal particion_m9 As String, ByVal nom_cuenta_m9 As String, ByVal codigo1_m9 As String, ByVal codigo2_m9 As String, ByVal codigo3_m9 As String) As Boolean
        ' Starts as False, so a partition with no matching rows, or a first query that fails
        ' before any row, reports nothing copied.
        reg_lv1_tmp_id = False
        Dim dbs_m9 As ADODB.Recordset
        Dim fallo_tmp_m9 As Boolean = False
        Try
            Try
                dbs_m9 = New ADODB.Recordset
                ' The first code is always queried, even when it is empty. The second and third
                ' codes are skipped when empty.
                dbs_m9.Open("select * from temporales where cuenta_mst = '" & sql_m9(cuenta_mst_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "' and codigo = '" & sql_m9(codigo1_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While dbs_m9.EOF = False
                    ' Both branches pass the same 14 values in the same order and differ only in
                    ' the eleventh, the system note, which follows the global language setting.
                    ' Any language other than "English" gets the Spanish note. ToString turns a
                    ' DBNull column into an empty string, so null columns do not throw here.
                    If idioma = "English" Then
                        hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Automatic Registration System", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                    Else
                        hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Registro Automático del Sistema", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                    End If
                    ' Set after each successful hand-over. If hist_dat_id throws on a later row,
                    ' the loop stops, the error is logged, and the result is False at the end.
                    reg_lv1_tmp_id = True
                    ' Without MoveNext the While loop would never reach EOF.
                    dbs_m9.MoveNext()
                End While
                If dbs_m9 Is Nothing = False Then
                    If dbs_m9.State > 0 Then
                        dbs_m9.Close()
                    End If
                    dbs_m9 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If dbs_m9 Is Nothing = False Then
                    If dbs_m9.State > 0 Then
                        dbs_m9.Close()
                    End If
                    dbs_m9 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                fallo_tmp_m9 = True
            End Try
            ' An empty second code means no second lookup.
            If codigo2_m9 <> "" Then
                Try
                    dbs_m9 = New ADODB.Recordset
                    ' The same lookup and copy as for the first code, reusing the dbs_m9 variable.
                    ' The previous recordset has already been closed and set to Nothing.
                    dbs_m9.Open("select * from temporales where cuenta_mst = '" & sql_m9(cuenta_mst_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "' and codigo = '" & sql_m9(codigo2_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While dbs_m9.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Automatic Registration System", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                        Else
                            hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Registro Automático del Sistema", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        dbs_m9.MoveNext()
                    End While
                    If dbs_m9 Is Nothing = False Then
                        If dbs_m9.State > 0 Then
                            dbs_m9.Close()
                        End If
                        dbs_m9 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If dbs_m9 Is Nothing = False Then
                        If dbs_m9.State > 0 Then
                            dbs_m9.Close()
                        End If
                        dbs_m9 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    fallo_tmp_m9 = True
                End Try
            End If
            ' An empty third code means no third lookup.
            If codigo3_m9 <> "" Then
                Try
                    dbs_m9 = New ADODB.Recordset
                    ' The same lookup and copy again. A failure here is logged under its own
                    ' label, and the result is then False.
                    dbs_m9.Open("select * from temporales where cuenta_mst = '" & sql_m9(cuenta_mst_m9) & "' and num_part = '" & sql_m9(num_part_m9) & "' and codigo = '" & sql_m9(codigo3_m9) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While dbs_m9.EOF = False
                        If idioma = "English" Then
                            hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Automatic Registration System", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                        Else
                            hist_dat_id({(dbs_m9.Fields("cuenta_mst").Value).ToString, (dbs_m9.Fields("num_part").Value).ToString, (dbs_m9.Fields("codigo").Value).ToString, (dbs_m9.Fields("tipo").Value).ToString, (dbs_m9.Fields("prioridad").Value).ToString, (dbs_m9.Fields("descripcion").Value).ToString, (dbs_m9.Fields("nom_cuenta").Value).ToString, (dbs_m9.Fields("particion").Value).ToString, (dbs_m9.Fields("hora").Value).ToString, (dbs_m9.Fields("fecha").Value).ToString, "Registro Automático del Sistema", (dbs_m9.Fields("receptor").Value).ToString, (dbs_m9.Fields("linea").Value).ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        dbs_m9.MoveNext()
                    End While
                    If dbs_m9 Is Nothing = False Then
                        If dbs_m9.State > 0 Then
                            dbs_m9.Close()
                        End If
                        dbs_m9 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If dbs_m9 Is Nothing = False Then
                        If dbs_m9.State > 0 Then
                            dbs_m9.Close()
                        End If
                        dbs_m9 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
                    fallo_tmp_m9 = True
                End Try
            End If
        Catch ex As Exception
            ' Reached only by errors outside the three inner handlers. Only the shared dbs_m9
            ' needs releasing.
            Err.Clear()
            If dbs_m9 Is Nothing = False Then
                If dbs_m9.State > 0 Then
                    dbs_m9.Close()
                End If
                dbs_m9 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - - reg_lv1_tmp_id - " & cuenta_mst_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
        End Try
        If fallo_tmp_m9 Then reg_lv1_tmp_id = False
    End Function
    ''' <summary>
    ''' Moves pending events to history. reg_lv1_tmp_id copies the rows matching up to three codes,
    ''' and only if it reports at least one copy are the rows deleted from temporales.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m9 As String, ByVal num_part_elim_tmp_m9 As String, ByVal nom_cuenta_elim_tmp_m9 As String, ByVal particion_elim_tmp_m9 As String, ByVal codigo1_elim_tmp_m9 As String, ByVal codigo2_elim_tmp_m9 As String, ByVal codigo3_elim_tmp_m9 As String) As Boolean
        Try
            Dim RegAffected As Object
            ' Name and partition are passed swapped relative to this method's own parameters,
            ' because reg_lv1_tmp_id takes particion before nom_cuenta.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m9, num_part_elim_tmp_m9, particion_elim_tmp_m9, nom_cuenta_elim_tmp_m9, codigo1_elim_tmp_m9, codigo2_elim_tmp_m9, codigo3_elim_tmp_m9) = True Then
                ' AND binds tighter than OR, so the condition is three groups, each matching
                ' account, partition number and one code, joined by OR. Rows for other accounts or
                ' partitions are not touched.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_m9(codigo1_elim_tmp_m9) & "' or cuenta_mst = '" & sql_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_m9(codigo2_elim_tmp_m9) & "' or cuenta_mst = '" & sql_m9(cuenta_mst_elim_tmp_m9) & "' and num_part = '" & sql_m9(num_part_elim_tmp_m9) & "' and codigo = '" & sql_m9(codigo3_elim_tmp_m9) & "'", RegAffected)
            End If
        Catch ex As Exception
            Err.Clear()
            ' Failures are recorded twice: a short entry with the first code in the Windows event
            ' log, and a full entry through errors_log.
            eventlog_control.WriteEntry(" Module2.9 - elim_tmp " & codigo1_elim_tmp_m9)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - - elim_tmp - " & cuenta_mst_elim_tmp_m9 & " - " & nom_cuenta_elim_tmp_m9 & " num_part: " & num_part_elim_tmp_m9 & " codigo: " & codigo1_elim_tmp_m9 & " particion:" & particion_elim_tmp_m9)
        End Try
    End Function
End Module
