Imports ADODB
Partial Module Module2_8

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal without ending
    ''' it early; for example a'b becomes a''b. Every account, partition, name and code value in
    ''' this module is wrapped with it before being concatenated into SQL.
    ''' </summary>
    Private Function sql_txt_m8(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Records a partition opening as a fixed sequence of stages: set or create the apertura row,
    ''' clear the cierre flag, update the horario flags, move pending temporales rows to history and
    ''' delete them, then restart the autotest timer. Each stage has its own Try, so a failure is
    ''' logged and the next stage still runs. The outer Try is a last resort that closes whichever
    ''' recordsets are still open.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m8 As String, ByVal num_part_m8 As String, ByVal nom_cuenta_m8 As String, ByVal particion_m8 As String) As Boolean
        Dim apertura As Recordset
        Dim cierre As Recordset
        Dim horario As Recordset
        Dim autotest As Recordset
    Try
        Try
            apertura = New Recordset
            ' The recordset is only used to test whether a row exists for this account and
            ' partition. The write itself goes through dbs.Execute.
            apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' At least one matching row means update in place. No row means insert one, so
            ' afterwards exactly this account and partition is marked open either way.
            If apertura.EOF = False Then
                Try
                    ' Stamps the opening with the shared fecha_mon and hora_mon values, so these
                    ' must already hold the current event's date and time when this runs.
                    dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_txt_m8(fecha_mon) & "', hora = '" & sql_txt_m8(hora_mon) & "' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")
                Catch ex As Exception
                    ' Clears the legacy VB Err object so no stale error state survives. The
                    ' failure is then logged with the account, name, partition number and
                    ' partition so the row can be found.
                    Call Err.Clear()
                    errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - apertura - Update" & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                End Try
            Else
                Try
                    ' A new row also stores the account name and partition text. The update branch
                    ' leaves those columns as they were.
                    dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_txt_m8(cuenta_m8) & "','" & sql_txt_m8(num_part_m8) & "','1','" & sql_txt_m8(nom_cuenta_m8) & "','" & sql_txt_m8(particion_m8) & "','" & sql_txt_m8(fecha_mon) & "','" & sql_txt_m8(hora_mon) & "')")
                Catch ex As Exception
                    Call Err.Clear()
                    errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - apertura - Insert into" & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                End Try
            End If
            ' Closing an already closed ADO recordset raises an error, so State is checked first.
            ' Zero means closed, and any higher value means it was opened.
            If Not apertura Is Nothing Then
                If apertura.State > 0 Then
                    apertura.Close()
                End If
                apertura = Nothing
            End If
        Catch ex As Exception
            Call Err.Clear()
            ' Open may have thrown after the object was created, leaving it closed. The State
            ' check then skips Close, and only the reference is dropped.
            If Not apertura Is Nothing Then
                If apertura.State > 0 Then
                    apertura.Close()
                End If
                apertura = Nothing
            End If
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
        End Try
        Try
            cierre = New Recordset
            ' Same pattern as the apertura stage. It runs even if that stage failed, because its
            ' errors were caught above.
            cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If cierre.EOF = False Then
                ' Only an existing cierre row is reset to '0'. Unlike apertura, no row is inserted
                ' when none exists.
                dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")
            End If
            If Not cierre Is Nothing Then
                If cierre.State > 0 Then
                    cierre.Close()
                End If
                cierre = Nothing
            End If
        Catch ex As Exception
            Call Err.Clear()
            If Not cierre Is Nothing Then
                If cierre.State > 0 Then
                    cierre.Close()
                End If
                cierre = Nothing
            End If
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - cierre - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
        End Try
        Try
            horario = New Recordset
            horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If horario.EOF = False Then
                ' The schedule row gets both flags changed together: opened '1' and closed '0'. A
                ' missing horario row is left absent.
                dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")
            End If
            If Not horario Is Nothing Then
                If horario.State > 0 Then
                    horario.Close()
                End If
                horario = Nothing
            End If
        Catch ex As Exception
            Call Err.Clear()
            If Not horario Is Nothing Then
                If horario.State > 0 Then
                    horario.Close()
                End If
                horario = Nothing
            End If
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - horario - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
        End Try
        ' Sits outside the per-stage Try blocks because elim_tmp catches and logs its own errors.
        ' The three event codes are passed as codigo1, codigo2 and codigo3, in that order.
        Call elim_tmp(cuenta_m8, num_part_m8, nom_cuenta_m8, particion_m8, "APNR", "RPAP", "CINB")
        Try
            autotest = New Recordset
            ' Selects all columns because the sincronico field is read below.
            autotest.Open("select * from autotest where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If autotest.EOF = False Then
                ' A null sincronico leaves the timer untouched.
                If IsDBNull(autotest.Fields("sincronico").Value) = False Then
                    ' Compares the field's string form, so only a value that renders exactly as
                    ' "False" restarts the timer. A Boolean False does; a stored 0 or other text
                    ' does not.
                    If autotest.Fields("sincronico").Value.ToString() = "False" Then
                        ' Restarts the self-test counter: temp1 goes back to '0' and hor_ini and
                        ' fecha take the local clock time as text, for example 2:05:09 PM stored
                        ' as 14:05:09, with the date in day/month/year order.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")
                    End If
                End If
            End If
            If Not autotest Is Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
        Catch ex As Exception
            Call Err.Clear()
            If Not autotest Is Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
            ' This log entry carries only the stage name, not the account details the other stages
            ' include.
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - autotest")
        End Try
    Catch ex As Exception
        ' Reached only for an exception that escaped the per-stage handlers. Any of the four
        ' recordsets may still be open here, so each is checked and closed independently.
        Call Err.Clear()
            If Not apertura Is Nothing Then
                If apertura.State > 0 Then
                    apertura.Close()
                End If
                apertura = Nothing
            End If
            If Not cierre Is Nothing Then
                If cierre.State > 0 Then
                    cierre.Close()
                End If
                cierre = Nothing
            End If
            If Not horario Is Nothing Then
                If horario.State > 0 Then
                    horario.Close()
                End If
                horario = Nothing
            End If
            If Not autotest Is Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
        errors_log(ex.Message(), "Servicio Eventos - Module2.8 - varios_apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
    End Try
    End Function
    ''' <summary>
    ''' Copies every temporales row for this account and partition whose codigo matches one of up to
    ''' three codes into history, one hist_dat_id_m8 call per row. Returns True if at least one row
    ''' was handed over and no code's query or copy failed. elim_tmp relies on that to decide
    ''' whether to delete. Note the parameter order: particion comes before nom_cuenta.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m8 As String, ByVal num_part_m8 As String, ByVal particion_m8 As String, ByVal nom_cuenta_m8 As String, ByVal codigo1_m8 As String, ByVal codigo2_m8 As String, ByVal codigo3_m8 As String) As Boolean
        ' Stays False when no row matched any code; any failed query or copy also returns False.
        reg_lv1_tmp_id = False
        Dim rs_temporales As Recordset
        Dim fallo_tmp_m8 As Boolean = False
    Try
        Try
            rs_temporales = New Recordset
            ' codigo1 is always queried, even when empty. Only codigo2 and codigo3 are skipped
            ' when empty below.
            rs_temporales.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo1_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While rs_temporales.EOF = False
                ' The only difference between the two branches is the fixed label in the eleventh
                ' array slot, chosen by the idioma setting. Every other slot comes straight from
                ' the row, and a null column becomes an empty string through DBNull.ToString.
                If idioma = "English" Then
                    ' The 14-element array order (account, partition number, code, type, priority,
                    ' description, name, partition, time, date, label, receiver, line, Nothing) is
                    ' positional. It must match what hist_dat_id_m8 expects, so reordering fields
                    ' here changes what history stores.
                    Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Automatic Registration System", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                Else
                    Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Registro Automático del Sistema", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                End If
            ' Set inside the loop. A later failure sets the result back to False at the end, so
            ' rows already copied are not deleted with the rest.
            reg_lv1_tmp_id = True
            ' Without advancing, EOF never turns True and the loop would repeat the same row
            ' forever.
            rs_temporales.MoveNext()
            Loop
            If Not rs_temporales Is Nothing Then
                If rs_temporales.State > 0 Then
                    Call rs_temporales.Close()
                End If
                rs_temporales = Nothing
            End If
        Catch ex As Exception
            Call Err.Clear()
            If Not rs_temporales Is Nothing Then
                If rs_temporales.State > 0 Then
                    Call rs_temporales.Close()
                End If
                rs_temporales = Nothing
            End If
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            fallo_tmp_m8 = True
        End Try
            ' An empty code means that slot is unused, so no query runs for it.
            If codigo2_m8 <> "" Then
                Try
                rs_temporales = New Recordset
                ' Reuses the same recordset variable. The previous block has already closed it and
                ' set it to Nothing, in both its success and error paths.
                rs_temporales.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo2_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While rs_temporales.EOF = False
                    If idioma = "English" Then
                        Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Automatic Registration System", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                    Else
                        Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Registro Automático del Sistema", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                    End If
                    reg_lv1_tmp_id = True
                rs_temporales.MoveNext()
                Loop
                If Not rs_temporales Is Nothing Then
                    If rs_temporales.State > 0 Then
                        Call rs_temporales.Close()
                    End If
                    rs_temporales = Nothing
                End If
            Catch ex As Exception
                Call Err.Clear()
                If Not rs_temporales Is Nothing Then
                    If rs_temporales.State > 0 Then
                        Call rs_temporales.Close()
                    End If
                    rs_temporales = Nothing
                End If
                ' Each code block logs under its own label (codigo 1, 2 or 3), so the log shows
                ' which query failed.
                errors_log(ex.Message(), "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                fallo_tmp_m8 = True
            End Try
            End If
            If codigo3_m8 <> "" Then
                Try
                rs_temporales = New Recordset
                ' Same copy loop as the codigo2 block, run for the third code.
                rs_temporales.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo3_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While rs_temporales.EOF = False
                    If idioma = "English" Then
                        Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Automatic Registration System", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                    Else
                        Call hist_dat_id_m8(New String() {rs_temporales.Fields("cuenta_mst").Value.ToString(), rs_temporales.Fields("num_part").Value.ToString(), rs_temporales.Fields("codigo").Value.ToString(), rs_temporales.Fields("tipo").Value.ToString(), rs_temporales.Fields("prioridad").Value.ToString(), rs_temporales.Fields("descripcion").Value.ToString(), rs_temporales.Fields("nom_cuenta").Value.ToString(), rs_temporales.Fields("particion").Value.ToString(), rs_temporales.Fields("hora").Value.ToString(), rs_temporales.Fields("fecha").Value.ToString(), "Registro Automático del Sistema", rs_temporales.Fields("receptor").Value.ToString(), rs_temporales.Fields("linea").Value.ToString(), Nothing})
                    End If
                    ' Any row found for the third code also makes the result True on its own.
                    reg_lv1_tmp_id = True
                rs_temporales.MoveNext()
                Loop
                If Not rs_temporales Is Nothing Then
                    If rs_temporales.State > 0 Then
                        Call rs_temporales.Close()
                    End If
                    rs_temporales = Nothing
                End If
            Catch ex As Exception
                Call Err.Clear()
                If Not rs_temporales Is Nothing Then
                    If rs_temporales.State > 0 Then
                        Call rs_temporales.Close()
                    End If
                    rs_temporales = Nothing
                End If
                errors_log(ex.Message(), "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                fallo_tmp_m8 = True
            End Try
            End If
    Catch ex As Exception
        Call Err.Clear()
        ' Only the last recordset assignment can still be open here. The earlier ones were closed
        ' inside their own blocks.
        If Not rs_temporales Is Nothing Then
            If rs_temporales.State > 0 Then
                Call rs_temporales.Close()
            End If
            rs_temporales = Nothing
        End If
        errors_log(ex.Message(), "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
    End Try

        If fallo_tmp_m8 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Rows are only deleted after reg_lv1_tmp_id reports that at least one was passed to history
    ''' and no code failed. When nothing matched, or a code failed, the table is left untouched.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m8 As String, ByVal num_part_elim_tmp_m8 As String, ByVal nom_cuenta_elim_tmp_m8 As String, ByVal particion_elim_tmp_m8 As String, ByVal codigo1_elim_tmp_m8 As String, ByVal codigo2_elim_tmp_m8 As String, ByVal codigo3_elim_tmp_m8 As String) As Boolean
    Try
        ' The argument order swaps particion and nom_cuenta relative to this function's own
        ' parameters, to match reg_lv1_tmp_id's signature.
        If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m8, num_part_elim_tmp_m8, particion_elim_tmp_m8, nom_cuenta_elim_tmp_m8, codigo1_elim_tmp_m8, codigo2_elim_tmp_m8, codigo3_elim_tmp_m8) = True Then
            ' SQL evaluates AND before OR, so this condition reads as three groups of account AND
            ' partition AND code, joined by OR. It deletes the rows for any of the three codes
            ' within this one account and partition.
            dbs.Execute("delete from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo1_elim_tmp_m8) & "' or cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo2_elim_tmp_m8) & "' or cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo3_elim_tmp_m8) & "'")
        End If
    Catch ex As Exception
            Call Err.Clear()
            ' Writes a short entry to the Windows event log naming only the first code, in
            ' addition to the detailed errors_log entry.
            eventlog_control.WriteEntry(" Module2.8 - elim_tmp " & codigo1_elim_tmp_m8)
            errors_log(ex.Message(), "Servicio Eventos - Module2.8 - - elim_tmp - " & cuenta_mst_elim_tmp_m8 & " - " & nom_cuenta_elim_tmp_m8 & " num_part: " & num_part_elim_tmp_m8 & " codigo: " & codigo1_elim_tmp_m8 & " particion:" & particion_elim_tmp_m8)
        End Try
    End Function
End Module
