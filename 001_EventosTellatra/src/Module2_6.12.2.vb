' Records an opening event for one account partition across several tables, then moves its pending
' temporary events into history. varios_apertura upserts the apertura row, clears the cierre flag,
' sets the horario flags, calls elim_tmp with three fixed codes and finally resets autotest for
' rows whose sincronico value reads "False". elim_tmp relies on reg_lv1_tmp_id to copy the
' matching temporales rows through hist_dat_id and deletes them only when that copy fully
' succeeded. Every statement is built by string concatenation on the shared dbs connection, with
' text arguments passed through sql_txt_m6, while fecha_mon, hora_mon and idioma are read from
' module state. Each step catches and logs its own errors to errors_log, so a failing step does
' not stop the steps after it.
Partial Module Module2_6
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' SQL literal, e.g. it's
    ''' becomes it''s; text without quotes is returned unchanged.
    ''' </summary>
    Private Function sql_txt_m6(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function
    ''' <summary>
    ''' Keys every table on cuenta_m6 plus num_part_m6; nom_cuenta_m6 and particion_m6 are only
    ''' stored when a new apertura row is inserted and are otherwise used in log text. The apertura,
    ''' cierre, horario and autotest steps each have their own Try, so one failure is logged and the
    ''' next step still runs.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m6 As String, ByVal num_part_m6 As String, ByVal nom_cuenta_m6 As String, ByVal particion_m6 As String) As Boolean
        Dim rec_apertura As ADODB.Recordset
        Dim rec_cierre As ADODB.Recordset
        Dim rec_horario As ADODB.Recordset
        Dim rec_autotest As ADODB.Recordset
        Try
            Try
                rec_apertura = New ADODB.Recordset
                ' The recordset is only used to test whether a row exists; all writes go through
                ' dbs.Execute.
                rec_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An existing row only gets its flag, date and time refreshed, so its stored
                ' nom_cuenta and particion are kept. A missing row is inserted with all seven
                ' values.
                If Not rec_apertura.EOF Then
                    Try
                        ' The inner Try lets an update or insert failure be logged with its own
                        ' label while the recordset is still closed afterwards.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - apertura - Update" & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    End Try
                Else
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_txt_m6(cuenta_m6) & "','" & sql_txt_m6(num_part_m6) & "','1','" & sql_txt_m6(nom_cuenta_m6) & "','" & sql_txt_m6(particion_m6) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - apertura - Insert into" & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    End Try
                End If
                ' Close is called only when State is non-zero, because adStateClosed is 0 and
                ' closing an already closed Recordset raises an error. The same guard follows
                ' every query in this file.
                If rec_apertura IsNot Nothing Then
                    If rec_apertura.State > 0 Then
                        rec_apertura.Close()
                    End If
                    rec_apertura = Nothing
                End If
            Catch ex As Exception
                ' Reached when Open or the EOF check throws, which skips the normal close above,
                ' so the recordset is released here instead.
                Err.Clear()
                If rec_apertura IsNot Nothing Then
                    If rec_apertura.State > 0 Then
                        rec_apertura.Close()
                    End If
                    rec_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            Try
                rec_cierre = New ADODB.Recordset
                ' Unlike apertura, no row is created here. Only an existing cierre row has its
                ' flag set to '0'.
                rec_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rec_cierre.EOF Then
                    ' This statement has no inner Try, so an update failure falls into the Catch
                    ' below with the "cierre" label.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'")
                End If
                If rec_cierre IsNot Nothing Then
                    If rec_cierre.State > 0 Then
                        rec_cierre.Close()
                    End If
                    rec_cierre = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rec_cierre IsNot Nothing Then
                    If rec_cierre.State > 0 Then
                        rec_cierre.Close()
                    End If
                    rec_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - cierre - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            Try
                rec_horario = New ADODB.Recordset
                rec_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rec_horario.EOF Then
                    ' Sets both flags in one statement, apertura '1' and cierre '0', which mirrors
                    ' what the two previous steps wrote to their own tables.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'")
                End If
                If rec_horario IsNot Nothing Then
                    If rec_horario.State > 0 Then
                        rec_horario.Close()
                    End If
                    rec_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rec_horario IsNot Nothing Then
                    If rec_horario.State > 0 Then
                        rec_horario.Close()
                    End If
                    rec_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - horario - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            ' Runs after the three table steps whatever their outcome. It copies the temporales
            ' rows with these three codes into history and then deletes them. It handles its own
            ' errors, and its return value is not used.
            elim_tmp(cuenta_m6, num_part_m6, nom_cuenta_m6, particion_m6, "APNR", "RPAP", "CINB")

            Try
                rec_autotest = New ADODB.Recordset
                ' Uses select * because the sincronico column is read below.
                rec_autotest.Open("select * from autotest where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rec_autotest.EOF Then
                    ' A null sincronico leaves the row untouched, the same as when no autotest row
                    ' exists.
                    If Not IsDBNull(rec_autotest.Fields("sincronico").Value) Then
                        ' Compares the value's text: a Boolean field yields "False", while a value
                        ' stored as "0" would not match and the row would be skipped.
                        If rec_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 to '0' and stamps the current time and date. Unlike the
                            ' apertura step, it uses Now rather than fecha_mon and hora_mon.
                            ' Converting to universal time and back yields local time again, so
                            ' hor_ini is 24-hour text such as 14:05:09 and fecha is day, month,
                            ' four-digit year. In .NET custom formats, "/" is replaced by the
                            ' current culture's date separator.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now().ToUniversalTime().ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt_m6(cuenta_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "'")
                        End If
                    End If
                End If
                If rec_autotest IsNot Nothing Then
                    If rec_autotest.State > 0 Then
                        rec_autotest.Close()
                    End If
                    rec_autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rec_autotest IsNot Nothing Then
                    If rec_autotest.State > 0 Then
                        rec_autotest.Close()
                    End If
                    rec_autotest = Nothing
                End If
                ' This log label carries no account details, unlike the other steps.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Catches anything the inner blocks let through. Each of the four recordsets is tested
            ' for Nothing first, because an earlier step may already have released it.
            Err.Clear()
            If rec_apertura IsNot Nothing Then
                If rec_apertura.State > 0 Then
                    rec_apertura.Close()
                End If
                rec_apertura = Nothing
            End If
            If rec_cierre IsNot Nothing Then
                If rec_cierre.State > 0 Then
                    rec_cierre.Close()
                End If
                rec_cierre = Nothing
            End If
            If rec_horario IsNot Nothing Then
                If rec_horario.State > 0 Then
                    rec_horario.Close()
                End If
                rec_horario = Nothing
            End If
            If rec_autotest IsNot Nothing Then
                If rec_autotest.State > 0 Then
                    rec_autotest.Close()
                End If
                rec_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - varios_apertura - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
    End Function
    ''' <summary>
    ''' Copies every temporales row matching the account, partition and each given code into history
    ''' through hist_dat_id. It returns True if at least one row was copied and no code's copy
    ''' failed. codigo1 is always queried; codigo2 and codigo3 are skipped when empty.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m6 As String, ByVal num_part_m6 As String, ByVal particion_m6 As String, ByVal nom_cuenta_m6 As String, ByVal codigo1_m6 As String, ByVal codigo2_m6 As String, ByVal codigo3_m6 As String) As Boolean
        ' Stays False when no code finds any row, which makes elim_tmp skip the delete.
        Dim resp_hist As Boolean = False
        Dim rec_tmp As ADODB.Recordset
        ' Set by a failure while processing any code, and applied at the end to override
        ' resp_hist.
        Dim fallo_tmp_m6 As Boolean = False
        Try
            Try
                rec_tmp = New ADODB.Recordset
                ' codigo1 is queried without an empty check, so an empty codigo1 matches only rows
                ' whose codigo is empty.
                rec_tmp.Open("select * from temporales where cuenta_mst = '" & sql_txt_m6(cuenta_mst_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "' and codigo = '" & sql_txt_m6(codigo1_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rec_tmp.EOF
                    ' idioma only selects the language of the eleventh element, the registrar
                    ' label. The first ten elements and the twelfth and thirteenth are copied from
                    ' the row, with DBNull fields becoming empty text through ToString, and the
                    ' fourteenth is Nothing.
                    If idioma = "English" Then
                        hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Automatic Registration System", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Stays True once any row of any code has gone to hist_dat_id, unless a row or
                    ' code fails, which sets it back to False so elim_tmp deletes nothing.
                    resp_hist = True
                    ' Without MoveNext the loop would pass the same row to hist_dat_id forever.
                    rec_tmp.MoveNext()
                End While
                If rec_tmp IsNot Nothing Then
                    If rec_tmp.State > 0 Then
                        rec_tmp.Close()
                    End If
                    rec_tmp = Nothing
                End If
            Catch ex As Exception
                ' When a failure happens mid-loop, the rows already handed to hist_dat_id stay
                ' copied. Because the method then returns False, they also stay in temporales, so
                ' a later call copies them again.
                Err.Clear()
                If rec_tmp IsNot Nothing Then
                    If rec_tmp.State > 0 Then
                        rec_tmp.Close()
                    End If
                    rec_tmp = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                fallo_tmp_m6 = True
            End Try

            ' Each code reuses rec_tmp with a fresh Recordset, since the previous block already
            ' closed it and set it to Nothing.
            If codigo2_m6 <> "" Then
                Try
                    rec_tmp = New ADODB.Recordset
                    rec_tmp.Open("select * from temporales where cuenta_mst = '" & sql_txt_m6(cuenta_mst_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "' and codigo = '" & sql_txt_m6(codigo2_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rec_tmp.EOF
                        If idioma = "English" Then
                            hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Automatic Registration System", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                        End If
                        resp_hist = True
                        rec_tmp.MoveNext()
                    End While
                    If rec_tmp IsNot Nothing Then
                        If rec_tmp.State > 0 Then
                            rec_tmp.Close()
                        End If
                        rec_tmp = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rec_tmp IsNot Nothing Then
                        If rec_tmp.State > 0 Then
                            rec_tmp.Close()
                        End If
                        rec_tmp = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    fallo_tmp_m6 = True
                End Try
            End If
            If codigo3_m6 <> "" Then
                Try
                    rec_tmp = New ADODB.Recordset
                    rec_tmp.Open("select * from temporales where cuenta_mst = '" & sql_txt_m6(cuenta_mst_m6) & "' and num_part = '" & sql_txt_m6(num_part_m6) & "' and codigo = '" & sql_txt_m6(codigo3_m6) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rec_tmp.EOF
                        If idioma = "English" Then
                            hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Automatic Registration System", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id({rec_tmp.Fields("cuenta_mst").Value.ToString, rec_tmp.Fields("num_part").Value.ToString, rec_tmp.Fields("codigo").Value.ToString, rec_tmp.Fields("tipo").Value.ToString, rec_tmp.Fields("prioridad").Value.ToString, rec_tmp.Fields("descripcion").Value.ToString, rec_tmp.Fields("nom_cuenta").Value.ToString, rec_tmp.Fields("particion").Value.ToString, rec_tmp.Fields("hora").Value.ToString, rec_tmp.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rec_tmp.Fields("receptor").Value.ToString, rec_tmp.Fields("linea").Value.ToString, Nothing})
                        End If
                        resp_hist = True
                        rec_tmp.MoveNext()
                    End While
                    If rec_tmp IsNot Nothing Then
                        If rec_tmp.State > 0 Then
                            rec_tmp.Close()
                        End If
                        rec_tmp = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rec_tmp IsNot Nothing Then
                        If rec_tmp.State > 0 Then
                            rec_tmp.Close()
                        End If
                        rec_tmp = Nothing
                    End If
                    ' The log text names the code slot (1, 2 or 3), not the code value, so the
                    ' failing code is identified by position.
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
                    fallo_tmp_m6 = True
                End Try
            End If

        Catch ex As Exception
            ' Closes rec_tmp only if a block left it open, then logs with the account details.
            Err.Clear()
            If rec_tmp IsNot Nothing Then
                If rec_tmp.State > 0 Then
                    rec_tmp.Close()
                End If
                rec_tmp = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - - reg_lv1_tmp_id - " & cuenta_mst_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
        ' Worked example: APNR finds 2 rows, RPAP none and CINB 1, so resp_hist is True and the
        ' result is True. If the CINB query throws instead, fallo_tmp_m6 becomes True and the
        ' result is False even though the APNR rows were copied.
        If fallo_tmp_m6 Then resp_hist = False
        Return resp_hist
    End Function
    ''' <summary>
    ''' Returns without deleting when reg_lv1_tmp_id copied nothing or any copy failed. A
    ''' failure in the delete is written to both the Windows event log and errors_log.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m6 As String, ByVal num_part_elim_tmp_m6 As String, ByVal nom_cuenta_elim_tmp_m6 As String, ByVal particion_elim_tmp_m6 As String, ByVal codigo1_elim_tmp_m6 As String, ByVal codigo2_elim_tmp_m6 As String, ByVal codigo3_elim_tmp_m6 As String) As Boolean
        Try
            ' Arguments are passed in reg_lv1_tmp_id's order, which takes particion before
            ' nom_cuenta, the reverse of this method's own parameters.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m6, num_part_elim_tmp_m6, particion_elim_tmp_m6, nom_cuenta_elim_tmp_m6, codigo1_elim_tmp_m6, codigo2_elim_tmp_m6, codigo3_elim_tmp_m6) Then
                ' AND binds tighter than OR, so the clause is three groups of cuenta_mst, num_part
                ' and one codigo, joined by OR. Rows of other accounts or partitions are
                ' untouched, and all three codes are removed in one statement.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_txt_m6(cuenta_mst_elim_tmp_m6) & "' and num_part = '" & sql_txt_m6(num_part_elim_tmp_m6) & "' and codigo = '" & sql_txt_m6(codigo1_elim_tmp_m6) & "' or cuenta_mst = '" & sql_txt_m6(cuenta_mst_elim_tmp_m6) & "' and num_part = '" & sql_txt_m6(num_part_elim_tmp_m6) & "' and codigo = '" & sql_txt_m6(codigo2_elim_tmp_m6) & "' or cuenta_mst = '" & sql_txt_m6(cuenta_mst_elim_tmp_m6) & "' and num_part = '" & sql_txt_m6(num_part_elim_tmp_m6) & "' and codigo = '" & sql_txt_m6(codigo3_elim_tmp_m6) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' The event log entry carries only codigo1; the account, partition and name go to
            ' errors_log on the next line.
            eventlog_control.WriteEntry(" Module2.6 - elim_tmp " & codigo1_elim_tmp_m6)
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - - elim_tmp - " & cuenta_mst_elim_tmp_m6 & " - " & nom_cuenta_elim_tmp_m6 & " num_part: " & num_part_elim_tmp_m6 & " codigo: " & codigo1_elim_tmp_m6 & " particion:" & particion_elim_tmp_m6)
        End Try
    End Function
End Module
