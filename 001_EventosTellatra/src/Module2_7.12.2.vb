' Marks an account partition as opened and then clears its pending temporary events.
' varios_apertura updates four tables one after another: apertura, cierre, horario and autotest.
' Between the horario and autotest steps it calls elim_tmp with three fixed codes. elim_tmp first
' asks reg_lv1_tmp_id to copy the matching temporales rows into history through hist_dat_id, and
' deletes those rows only when that copy reports success. All three methods share the module
' connection dbs and run each query through texto_sql_m7.
Partial Module Module2_7
    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil, which the database reads back as O'Neil. Account, partition, name
    ''' and code values in this module pass through it before being concatenated into queries.
    ''' </summary>
    Private Function texto_sql_m7(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Runs its steps in a fixed order: apertura, then cierre, then horario, then the temporales
    ''' cleanup through elim_tmp, then autotest. Each step has its own Try, so a failure in one step
    ''' is logged with the account details and the later steps still run. The outer Try only catches
    ''' what escapes those inner blocks.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m7 As String, ByVal num_part_m7 As String, ByVal nom_cuenta_m7 As String, ByVal particion_m7 As String) As Boolean
        Dim r_var_aper As ADODB.Recordset
        Dim r_var_ciere As ADODB.Recordset
        Dim r_var_horario As ADODB.Recordset
        Dim r_au_apertura As ADODB.Recordset

        Try

            Try
                r_var_aper = New ADODB.RecordsetClass

                ' The recordset is opened only to learn whether a row exists for this account and
                ' partition. Only EOF is read from it; the change itself is made with dbs.Execute.
                r_var_aper.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' An existing row only gets apertura set to '1' and a new fecha/hora stamp from
                ' the shared fecha_mon and hora_mon values. Its stored name and partition are left
                ' as they are. Only when no row exists is a new one inserted, and that row also
                ' carries nom_cuenta and particion.
                If Not r_var_aper.EOF Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the legacy VB Err object so a stale error does not
                        ' linger. The insert or update failure is only logged, and the recordset
                        ' is still closed below.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - apertura - Update" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

                    End Try

                Else
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & texto_sql_m7(cuenta_m7) & "','" & texto_sql_m7(num_part_m7) & "','1','" & texto_sql_m7(nom_cuenta_m7) & "','" & texto_sql_m7(particion_m7) & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - apertura - Insert into" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

                    End Try

                End If

                ' State greater than zero means the recordset is still open. Setting it to Nothing
                ' afterwards lets the outer Catch skip it, so it is never closed twice.
                If Not r_var_aper Is Nothing Then
                    If r_var_aper.State > 0 Then
                        r_var_aper.Close()
                    End If
                    r_var_aper = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                ' Same cleanup as on the normal path, because an exception from Open or Execute
                ' would otherwise leave the recordset open.
                If Not r_var_aper Is Nothing Then
                    If r_var_aper.State > 0 Then
                        r_var_aper.Close()
                    End If
                    r_var_aper = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

            End Try

            Try
                r_var_ciere = New ADODB.RecordsetClass

                ' Unlike apertura, cierre is only updated, never inserted. An account with no
                ' cierre row keeps having none.
                r_var_ciere.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If Not r_var_ciere.EOF Then
                    ' Clears the close flag so the account is no longer recorded as closed once it
                    ' has been opened.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'")
                End If

                If Not r_var_ciere Is Nothing Then
                    If r_var_ciere.State > 0 Then
                        r_var_ciere.Close()
                    End If
                    r_var_ciere = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not r_var_ciere Is Nothing Then
                    If r_var_ciere.State > 0 Then
                        r_var_ciere.Close()
                    End If
                    r_var_ciere = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - cierre - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

            End Try

            Try
                r_var_horario = New ADODB.RecordsetClass

                r_var_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' horario holds both flags in one row, so one update sets apertura to '1' and
                ' cierre to '0' together. As with cierre, a missing row is not created.
                If Not r_var_horario.EOF Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'")
                End If

                If Not r_var_horario Is Nothing Then
                    If r_var_horario.State > 0 Then
                        r_var_horario.Close()
                    End If
                    r_var_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not r_var_horario Is Nothing Then
                    If r_var_horario.State > 0 Then
                        r_var_horario.Close()
                    End If
                    r_var_horario = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - horario - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

            End Try

            'VARIOS APERTURA y VARIOS CIERRE
            elim_tmp(cuenta_m7, num_part_m7, nom_cuenta_m7, particion_m7, "APNR", "RPAP", "CINB")

            ' Runs after elim_tmp, which is called just above this block with the codes APNR, RPAP
            ' and CINB. That call has its own error handling, so a failure there does not stop
            ' this autotest step.
            Try
                r_au_apertura = New ADODB.RecordsetClass

                ' Uses select * because the sincronico column is read from the row. Only the first
                ' matching row is examined.
                r_au_apertura.Open("select * from autotest where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If Not r_au_apertura.EOF Then
                    ' A NULL sincronico leaves autotest untouched. Otherwise the value is compared
                    ' as text with "False", which is how a Boolean field prints through ToString.
                    ' Any other text, including "True", also skips the update.
                    If Not IsDBNull(r_au_apertura.Fields("sincronico").Value) Then
                        If r_au_apertura.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 to '0' and restarts hor_ini and fecha at the current
                            ' moment. Converting to UTC and back to local gives local time,
                            ' formatted like 09:05:03 for the hour and as two-digit day/two-digit
                            ' month/four-digit year for the date.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m7(cuenta_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'")
                        End If
                    End If
                End If

                If Not r_au_apertura Is Nothing Then
                    If r_au_apertura.State > 0 Then
                        r_au_apertura.Close()
                    End If
                    r_au_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not r_au_apertura Is Nothing Then
                    If r_au_apertura.State > 0 Then
                        r_au_apertura.Close()
                    End If
                    r_au_apertura = Nothing
                End If

                ' Unlike the other steps, this log entry carries no account or partition details.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - autotest")

            End Try

        Catch ex As Exception
            ' Only exceptions that escape the inner Try blocks land here. It closes whichever
            ' recordsets are still non-Nothing, since each inner block has already released its
            ' own.
            Err.Clear()

            If Not r_var_aper Is Nothing Then
                If r_var_aper.State > 0 Then
                    r_var_aper.Close()
                End If
                r_var_aper = Nothing
            End If

            If Not r_var_ciere Is Nothing Then
                If r_var_ciere.State > 0 Then
                    r_var_ciere.Close()
                End If
                r_var_ciere = Nothing
            End If

            If Not r_var_horario Is Nothing Then
                If r_var_horario.State > 0 Then
                    r_var_horario.Close()
                End If
                r_var_horario = Nothing
            End If

            If Not r_au_apertura Is Nothing Then
                If r_au_apertura.State > 0 Then
                    r_au_apertura.Close()
                End If
                r_au_apertura = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.7 - varios_apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
        End Try
    End Function

    ''' <summary>
    ''' Copies every temporales row for this account and partition whose codigo equals one of up to
    ''' three codes into the history through hist_dat_id. Returns True once any row has been handed
    ''' over, and False if none matched or any read failed. Each code gets its own Try, so a
    ''' failure on one code is logged and the other codes are still read.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m7 As String, ByVal num_part_m7 As String, ByVal particion_m7 As String, ByVal nom_cuenta_m7 As String, ByVal codigo1_m7 As String, ByVal codigo2_m7 As String, ByVal codigo3_m7 As String) As Boolean
        ' The result starts as False and turns True as soon as one row has been handed to
        ' hist_dat_id. The failure flag below can still force it back to False.
        reg_lv1_tmp_id = False
        Dim recordsets As ADODB.Recordset
        ' Set by any failed code lookup. It makes the final result False even when other codes
        ' copied rows, so elim_tmp then skips its delete.
        Dim fallo_tmp_m7 As Boolean = False

        Try

            Try
                recordsets = New ADODB.RecordsetClass

                ' The first code is always queried, even when it is empty. The second and third
                ' are queried only when non-empty.
                recordsets.Open("select * from temporales where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "' and codigo = '" & texto_sql_m7(codigo1_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                While Not recordsets.EOF
                    ' idioma only picks the language of the label in position 10 of the array. The
                    ' other positions keep the same order for both languages, taken from the
                    ' columns cuenta_mst through linea, with Nothing as the fourteenth entry.
                    If idioma = "English" Then
                        hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Automatic Registration System", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Registro Automático del Sistema", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                    End If

                    ' Set after hist_dat_id returns, so a row whose handoff throws goes to the
                    ' Catch below and does not count as copied.
                    reg_lv1_tmp_id = True
                    recordsets.MoveNext()
                End While

                If Not recordsets Is Nothing Then
                    If recordsets.State > 0 Then
                        recordsets.Close()
                    End If
                    recordsets = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not recordsets Is Nothing Then
                    If recordsets.State > 0 Then
                        recordsets.Close()
                    End If
                    recordsets = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.7 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                ' Flags the failure while still letting codes 2 and 3 run, so one bad lookup does
                ' not hide rows under the other codes from the log.
                fallo_tmp_m7 = True

            End Try

            ' An empty second code skips its lookup entirely, so callers can pass "" when fewer
            ' than three codes are needed.
            If Not codigo2_m7 = "" Then
                Try
                    recordsets = New ADODB.RecordsetClass

                    recordsets.Open("select * from temporales where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "' and codigo = '" & texto_sql_m7(codigo2_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    While Not recordsets.EOF
                        If idioma = "English" Then
                            hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Automatic Registration System", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Registro Automático del Sistema", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                        End If

                        reg_lv1_tmp_id = True
                        recordsets.MoveNext()
                    End While

                    If Not recordsets Is Nothing Then
                        If recordsets.State > 0 Then
                            recordsets.Close()
                        End If
                        recordsets = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not recordsets Is Nothing Then
                        If recordsets.State > 0 Then
                            recordsets.Close()
                        End If
                        recordsets = Nothing
                    End If

                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    fallo_tmp_m7 = True

                End Try
            End If

            ' Same pattern as the second code: the query runs only for a non-empty value, and its
            ' rows go to history one by one.
            If Not codigo3_m7 = "" Then
                Try
                    recordsets = New ADODB.RecordsetClass

                    recordsets.Open("select * from temporales where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "' and codigo = '" & texto_sql_m7(codigo3_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    While Not recordsets.EOF
                        If idioma = "English" Then
                            hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Automatic Registration System", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {recordsets.Fields("cuenta_mst").Value.ToString, recordsets.Fields("num_part").Value.ToString, recordsets.Fields("codigo").Value.ToString, recordsets.Fields("tipo").Value.ToString, recordsets.Fields("prioridad").Value.ToString, recordsets.Fields("descripcion").Value.ToString, recordsets.Fields("nom_cuenta").Value.ToString, recordsets.Fields("particion").Value.ToString, recordsets.Fields("hora").Value.ToString, recordsets.Fields("fecha").Value.ToString, "Registro Automático del Sistema", recordsets.Fields("receptor").Value.ToString, recordsets.Fields("linea").Value.ToString, Nothing})
                        End If

                        reg_lv1_tmp_id = True
                        recordsets.MoveNext()
                    End While

                    If Not recordsets Is Nothing Then
                        If recordsets.State > 0 Then
                            recordsets.Close()
                        End If
                        recordsets = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not recordsets Is Nothing Then
                        If recordsets.State > 0 Then
                            recordsets.Close()
                        End If
                        recordsets = Nothing
                    End If

                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
                    fallo_tmp_m7 = True

                End Try
            End If

        Catch ex As Exception
            Err.Clear()
            If Not recordsets Is Nothing Then
                If recordsets.State > 0 Then
                    recordsets.Close()
                End If
                recordsets = Nothing
            End If

            ' Reached only when something outside the three inner blocks throws. The function then
            ' returns whatever has been set so far, unless the failure flag forces False.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - - reg_lv1_tmp_id - " & cuenta_mst_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)

        End Try
        ' Any failed lookup overrides a True result. For example, if code 1 copies two rows but
        ' code 2's query fails, the function returns False and nothing is deleted.
        If fallo_tmp_m7 Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Copies the rows for up to three codes to history and deletes them from temporales only when
    ''' that copy reports success. The Boolean result is never assigned here.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m7 As String, ByVal num_part_elim_tmp_m7 As String, ByVal nom_cuenta_elim_tmp_m7 As String, ByVal particion_elim_tmp_m7 As String, ByVal codigo1_elim_tmp_m7 As String, ByVal codigo2_elim_tmp_m7 As String, ByVal codigo3_elim_tmp_m7 As String) As Boolean
        Try
            ' reg_lv1_tmp_id takes particion before nom_cuenta, the reverse of this method's own
            ' parameter order, so the two arguments are swapped in this call. Keep that order if
            ' either signature changes.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m7, num_part_elim_tmp_m7, particion_elim_tmp_m7, nom_cuenta_elim_tmp_m7, codigo1_elim_tmp_m7, codigo2_elim_tmp_m7, codigo3_elim_tmp_m7) = True Then
                ' AND binds tighter than OR in SQL, so this deletes rows that match the account,
                ' the partition and any one of the three codes. It runs only after reg_lv1_tmp_id
                ' reports at least one row copied to history. When none were copied, or when any
                ' read failed, temporales is left untouched.
                dbs.Execute("delete from temporales where cuenta_mst = '" & texto_sql_m7(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & texto_sql_m7(num_part_elim_tmp_m7) & "' and codigo = '" & texto_sql_m7(codigo1_elim_tmp_m7) & "' or cuenta_mst = '" & texto_sql_m7(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & texto_sql_m7(num_part_elim_tmp_m7) & "' and codigo = '" & texto_sql_m7(codigo2_elim_tmp_m7) & "' or cuenta_mst = '" & texto_sql_m7(cuenta_mst_elim_tmp_m7) & "' and num_part = '" & texto_sql_m7(num_part_elim_tmp_m7) & "' and codigo = '" & texto_sql_m7(codigo3_elim_tmp_m7) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' Writes a short Windows event-log entry naming only the first code, then logs the
            ' full account details through errors_log.
            eventlog_control.WriteEntry(" Module2.7 - elim_tmp " & codigo1_elim_tmp_m7)
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - - elim_tmp - " & cuenta_mst_elim_tmp_m7 & " - " & nom_cuenta_elim_tmp_m7 & " num_part: " & num_part_elim_tmp_m7 & " codigo: " & codigo1_elim_tmp_m7 & " particion:" & particion_elim_tmp_m7)
        End Try
    End Function

End Module
