Partial Module Module2_6
    ''' <summary>
    ''' Builds an ADO command on the module connection dbs that binds each value, in order, to the
    ''' next "?" placeholder in texto_sql. Every value is sent as an input wide-string parameter.
    ''' Callers either Execute the returned command or pass it to Recordset.Open.
    ''' </summary>
    Private Function sql_cmd(ByVal texto_sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = texto_sql
        For Each valor As String In valores
            ' A Nothing value is bound as an empty string, so callers can pass unset module values
            ' without special handling.
            Dim texto As String = If(valor, "")
            ' The parameter size is the text length but never below 1, so an empty value still
            ' gets a valid size. For example, "AB" gets size 2 and "" gets size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Records an opening for one account and partition. It upserts the apertura row, clears the
    ''' closing flag in cierre and sets the flags in horario. It then hands the matching temporales
    ''' events to elim_tmp and restarts the self-test when the site is not synchronised. Each step
    ''' has its own Try, so a failure is logged and the next step still runs.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m6 As String, ByVal num_part_m6 As String, ByVal nom_cuenta_m6 As String, ByVal particion_m6 As String) As Boolean
        Dim apertura_mon As ADODB.Recordset
        Dim cierre_mon As ADODB.Recordset
        Dim horario_mon As ADODB.Recordset
        Dim autotest_Mon As ADODB.Recordset
        Try
            Try
                apertura_mon = New ADODB.Recordset
                ' The recordset is opened only to test whether a row exists for this account and
                ' partition. The change itself is made by a separate command, not through the
                ' recordset.
                apertura_mon.Open(sql_cmd("select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not apertura_mon.EOF Then
                    Try
                        ' The date and time come from the module values fecha_mon and hora_mon,
                        ' not from the clock. They must be set before this runs, or empty strings
                        ' are stored.
                        sql_cmd("update apertura set apertura = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta_m6, num_part_m6).Execute()
                    Catch excep As Exception
                        Err.Clear()
                        errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - apertura - Update" & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    End Try
                Else
                    Try
                        ' With no existing row, a new one is inserted with apertura = '1',
                        ' carrying the account name and partition that the update branch leaves
                        ' untouched.
                        sql_cmd("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta_m6, num_part_m6, nom_cuenta_m6, particion_m6, fecha_mon, hora_mon).Execute()
                    Catch excep As Exception
                        Err.Clear()
                        errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - apertura - Insert into" & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    End Try
                End If
                ' Closing only when State is above 0 avoids calling Close on a recordset that
                ' never opened. Setting it to Nothing afterwards lets the outer handler skip it.
                If Not apertura_mon Is Nothing Then
                    If apertura_mon.State > 0 Then apertura_mon.Close()
                    apertura_mon = Nothing
                End If
            Catch excep As Exception
                ' Reached when the select fails; the recordset may be half-open, so it is closed
                ' here before logging.
                Err.Clear()
                If Not apertura_mon Is Nothing Then
                    If apertura_mon.State > 0 Then apertura_mon.Close()
                    apertura_mon = Nothing
                End If
                errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            Try
                cierre_mon = New ADODB.Recordset
                ' Only an existing cierre row is changed; when none exists nothing is inserted,
                ' unlike the apertura step.
                cierre_mon.Open(sql_cmd("select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not cierre_mon.EOF Then
                    sql_cmd("update cierre set cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6).Execute()
                End If
                If Not cierre_mon Is Nothing Then
                    If cierre_mon.State > 0 Then cierre_mon.Close()
                    cierre_mon = Nothing
                End If
            Catch excep As Exception
                Err.Clear()
                If Not cierre_mon Is Nothing Then
                    If cierre_mon.State > 0 Then cierre_mon.Close()
                    cierre_mon = Nothing
                End If
                errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - cierre - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            Try
                horario_mon = New ADODB.Recordset
                horario_mon.Open(sql_cmd("select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not horario_mon.EOF Then
                    ' An opening sets apertura to '1' and cierre to '0' together, so the schedule
                    ' row never shows both flags from a previous closing.
                    sql_cmd("update horario set apertura = '1', cierre = '0' where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6).Execute()
                End If
                If Not horario_mon Is Nothing Then
                    If horario_mon.State > 0 Then horario_mon.Close()
                    horario_mon = Nothing
                End If
            Catch excep As Exception
                Err.Clear()
                If Not horario_mon Is Nothing Then
                    If horario_mon.State > 0 Then horario_mon.Close()
                    horario_mon = Nothing
                End If
                errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - horario - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            ' Passes three event codes for this account and partition: their temporales rows are
            ' copied to history and then deleted. Any errors are logged inside elim_tmp, so the
            ' self-test step below still runs.
            elim_tmp(cuenta_m6, num_part_m6, nom_cuenta_m6, particion_m6, "APNR", "RPAP", "CINB")
            Try
                autotest_Mon = New ADODB.Recordset
                autotest_Mon.Open(sql_cmd("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_m6, num_part_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not autotest_Mon.EOF Then
                    ' A NULL in sincronico leaves the self-test untouched, as does a missing
                    ' autotest row.
                    If Not IsDBNull(autotest_Mon.Fields("sincronico").Value) Then
                        ' The field value is compared by its text, so a boolean false renders as
                        ' "False" and matches. Any other value, such as "True", skips the restart.
                        If autotest_Mon.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarting sets temp1 back to '0' and stamps the start time and date
                            ' from the clock. The time is formatted like "14:05:09" and the date
                            ' as day, month and four-digit year separated by slashes.
                            sql_cmd("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), cuenta_m6, num_part_m6).Execute()
                        End If
                    End If
                End If
                If Not autotest_Mon Is Nothing Then
                    If autotest_Mon.State > 0 Then autotest_Mon.Close()
                    autotest_Mon = Nothing
                End If
            Catch excep As Exception
                Err.Clear()
                If Not autotest_Mon Is Nothing Then
                    If autotest_Mon.State > 0 Then autotest_Mon.Close()
                    autotest_Mon = Nothing
                End If
                errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - autotest")
            End Try
        Catch excep As Exception
            ' Runs only for errors outside the inner handlers. It closes whichever recordsets are
            ' still open, since the inner blocks may have left one set.
            Err.Clear()
            If Not apertura_mon Is Nothing Then
                If apertura_mon.State > 0 Then apertura_mon.Close()
                apertura_mon = Nothing
            End If
            If Not cierre_mon Is Nothing Then
                If cierre_mon.State > 0 Then cierre_mon.Close()
                cierre_mon = Nothing
            End If
            If Not horario_mon Is Nothing Then
                If horario_mon.State > 0 Then horario_mon.Close()
                horario_mon = Nothing
            End If
            If Not autotest_Mon Is Nothing Then
                If autotest_Mon.State > 0 Then autotest_Mon.Close()
                autotest_Mon = Nothing
            End If
            errors_log(excep.Message, "Servicio Eventos - Module2.6 - varios_apertura - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
    End Function

    ''' <summary>
    ''' Copies every temporales row for this account, partition and up to three codes into history
    ''' through hist_dat_id. It returns True when any row was copied for any code and no code
    ''' failed, and False otherwise. It takes particion before nom_cuenta, the reverse of elim_tmp.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m6 As String, ByVal num_part_m6 As String, ByVal particion_m6 As String, ByVal nom_cuenta_m6 As String, ByVal codigo1_m6 As String, ByVal codigo2_m6 As String, ByVal codigo3_m6 As String) As Boolean
        Dim temp_mon As ADODB.Recordset
        Dim fallo_tmp_m6 As Boolean = False
        reg_lv1_tmp_id = False
        Try
            Try
                temp_mon = New ADODB.Recordset
                ' The first code is always queried, even when empty. The second and third are
                ' queried only when they are not empty.
                temp_mon.Open(sql_cmd("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m6, num_part_m6, codigo1_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                Do While Not temp_mon.EOF
                    ' The label in the eleventh array slot depends on idioma. Only the exact text
                    ' "English" selects the English label; any other value gives the Spanish one.
                    If idioma = "English" Then
                        ' Each row becomes a 14-element string array in a fixed order, with the
                        ' last slot left Nothing. A NULL column turns into an empty string through
                        ' DBNull's ToString.
                        hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Automatic Registration System", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Registro Automático del Sistema", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' The flag is set per copied row, so a code with no rows leaves it as it was
                    ' and a later code can still set it.
                    reg_lv1_tmp_id = True
                    temp_mon.MoveNext()
                Loop
                If Not temp_mon Is Nothing Then
                    If temp_mon.State > 0 Then temp_mon.Close()
                    temp_mon = Nothing
                End If
            Catch excep As Exception
                Err.Clear()
                If Not temp_mon Is Nothing Then
                    If temp_mon.State > 0 Then temp_mon.Close()
                    temp_mon = Nothing
                End If
                ' A failure on one code is logged and the loop for the next code still runs; rows
                ' already sent to history stay there.
                errors_log(excep.Message, "Servicio Eventos - Module2.6 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                fallo_tmp_m6 = True
            End Try
            If codigo2_m6 <> "" Then
                Try
                    temp_mon = New ADODB.Recordset
                    ' Same query and copy as the first code, but for the second one.
                    temp_mon.Open(sql_cmd("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m6, num_part_m6, codigo2_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While Not temp_mon.EOF
                        If idioma = "English" Then
                            hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Automatic Registration System", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Registro Automático del Sistema", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        temp_mon.MoveNext()
                    Loop
                    If Not temp_mon Is Nothing Then
                        If temp_mon.State > 0 Then temp_mon.Close()
                        temp_mon = Nothing
                    End If
                Catch excep As Exception
                    Err.Clear()
                    If Not temp_mon Is Nothing Then
                        If temp_mon.State > 0 Then temp_mon.Close()
                        temp_mon = Nothing
                    End If
                    errors_log(excep.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    fallo_tmp_m6 = True
                End Try
            End If
            If codigo3_m6 <> "" Then
                Try
                    temp_mon = New ADODB.Recordset
                    ' Same query and copy as the first code, but for the third one.
                    temp_mon.Open(sql_cmd("select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_m6, num_part_m6, codigo3_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While Not temp_mon.EOF
                        If idioma = "English" Then
                            hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Automatic Registration System", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {temp_mon.Fields("cuenta_mst").Value.ToString, temp_mon.Fields("num_part").Value.ToString, temp_mon.Fields("codigo").Value.ToString, temp_mon.Fields("tipo").Value.ToString, temp_mon.Fields("prioridad").Value.ToString, temp_mon.Fields("descripcion").Value.ToString, temp_mon.Fields("nom_cuenta").Value.ToString, temp_mon.Fields("particion").Value.ToString, temp_mon.Fields("hora").Value.ToString, temp_mon.Fields("fecha").Value.ToString, "Registro Automático del Sistema", temp_mon.Fields("receptor").Value.ToString, temp_mon.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        temp_mon.MoveNext()
                    Loop
                    If Not temp_mon Is Nothing Then
                        If temp_mon.State > 0 Then temp_mon.Close()
                        temp_mon = Nothing
                    End If
                Catch excep As Exception
                    Err.Clear()
                    If Not temp_mon Is Nothing Then
                        If temp_mon.State > 0 Then temp_mon.Close()
                        temp_mon = Nothing
                    End If
                    errors_log(excep.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    fallo_tmp_m6 = True
                End Try
            End If
        Catch excep As Exception
            ' Catches anything outside the per-code handlers and closes the shared recordset
            ' variable that all three queries reuse.
            Err.Clear()
            If Not temp_mon Is Nothing Then
                If temp_mon.State > 0 Then temp_mon.Close()
                temp_mon = Nothing
            End If
            errors_log(excep.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
        If fallo_tmp_m6 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Copies the temporales events for the given codes to history, then deletes them. The delete
    ''' runs only after reg_lv1_tmp_id reports at least one copied row, so nothing is removed when
    ''' no event was found.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m6 As String, ByVal num_part_elim_tmp_m6 As String, ByVal nom_cuenta_elim_tmp_m6 As String, ByVal particion_elim_tmp_m6 As String, ByVal codigo1_elim_tmp_m6 As String, ByVal codigo2_elim_tmp_m6 As String, ByVal codigo3_elim_tmp_m6 As String) As Boolean
        Try
            ' The arguments are reordered here so that particion and nom_cuenta land in the
            ' positions reg_lv1_tmp_id expects.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m6, num_part_elim_tmp_m6, particion_elim_tmp_m6, nom_cuenta_elim_tmp_m6, codigo1_elim_tmp_m6, codigo2_elim_tmp_m6, codigo3_elim_tmp_m6) = True Then
                ' AND binds tighter than OR, so the filter is three (account, partition, code)
                ' groups. The nine parameters repeat the account and partition for each code. For
                ' example, codes "A", "B" and "C" delete rows matching account and partition with
                ' code A, B or C.
                sql_cmd("delete from temporales where cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ? or cuenta_mst = ? and num_part = ? and codigo = ?", cuenta_mst_elim_tmp_m6, num_part_elim_tmp_m6, codigo1_elim_tmp_m6, cuenta_mst_elim_tmp_m6, num_part_elim_tmp_m6, codigo2_elim_tmp_m6, cuenta_mst_elim_tmp_m6, num_part_elim_tmp_m6, codigo3_elim_tmp_m6).Execute()
            End If
        Catch excep As Exception
            Err.Clear()
            ' The error is written both to the Windows event log, with the first code, and to
            ' errors_log with the full account details.
            eventlog_control.WriteEntry(" Module2.6 - elim_tmp " & codigo1_elim_tmp_m6)
            errors_log(excep.Message, "Servicio Eventos - Module2.6 - - elim_tmp - " & cuenta_mst_elim_tmp_m6 & " - " & nom_cuenta_elim_tmp_m6 & " num_part: " & num_part_elim_tmp_m6 & " codigo: " & codigo1_elim_tmp_m6 & " particion:" & particion_elim_tmp_m6)
        End Try
    End Function
End Module
