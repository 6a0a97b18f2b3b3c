Imports ADODB

Partial Module Module2_5

    '***************   FUNCION QUE GESTIONA LAS APERTURAS, ELIMINACION DE CIERRE Y DESHABILIACION DE HORARIO   *********************************
    Private Function varios_apertura(ByVal cuenta_m5 As String, ByVal num_part_m5 As String, ByVal nom_cuenta_m5 As String, ByVal particion_m5 As String) As Boolean

        ' The four recordsets are only used to test whether a row exists for the account and
        ' partition, and each is closed and set to Nothing as soon as its step ends, so the outer
        ' handler below closes only the ones a failure left open.
        Dim OpenRS3, OpenRS4, OpenRS5, OpenRS6 As ADODB.Recordset

        ' Each step runs in its own Try block, so a failure while handling apertura, cierre,
        ' horario or autotest is logged and the remaining steps still run in the same order.
        Try
            ' Records the opening. If a row exists for this cuenta_mst and num_part it is updated,
            ' otherwise one is inserted, so the table keeps at most one row per pair as long as
            ' every write goes through this path.
            Try
                OpenRS3 = New ADODB.Recordset
                ' The recordset is opened dynamic and read-only only so EOF can be checked. Every
                ' value placed in the SQL passes through sql_m5, which doubles its single quotes.
                OpenRS3.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' EOF is False when at least one matching row came back, so the existing row is
                ' overwritten rather than a second one added.
                If OpenRS3.EOF = False Then ' UPDATE
                    Try
                        ' The update writes only the flag, fecha and hora from the shared
                        ' fecha_mon and hora_mon. nom_cuenta and particion keep whatever the
                        ' insert stored when the row was first created.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_m5(fecha_mon) & "', hora = '" & sql_m5(hora_mon) & "' where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the legacy VB Err object. The exception itself is
                        ' already handled by this Catch and is passed to errors_log with the
                        ' account, name, partition number and partition.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - apertura - Update" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    End Try

                Else
                    Try ' INSERT
                        ' A new row gets all seven columns: apertura '1', the account name and
                        ' partition from the caller, and fecha and hora from fecha_mon and
                        ' hora_mon.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_m5(cuenta_m5) & "','" & sql_m5(num_part_m5) & "','1','" & sql_m5(nom_cuenta_m5) & "','" & sql_m5(particion_m5) & "','" & sql_m5(fecha_mon) & "','" & sql_m5(hora_mon) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - apertura - Insert into" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    End Try
                End If

                ' A State of 0 means the recordset is closed, so Close is called only on one that
                ' is still open. Setting the variable to Nothing stops the outer handler from
                ' closing it a second time.
                If Not OpenRS3 Is Nothing Then
                    If OpenRS3.State > 0 Then
                        OpenRS3.Close()
                    End If
                    OpenRS3 = Nothing
                End If

            Catch ex As Exception
                ' If Open or either write throws, the recordset is closed here before the error is
                ' logged. Control then continues with the cierre step.
                Err.Clear()
                If Not OpenRS3 Is Nothing Then
                    If OpenRS3.State > 0 Then
                        OpenRS3.Close()
                    End If
                    OpenRS3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' Clears the closing flag for the account and partition. Only an existing row is
            ' updated; when no cierre row exists, nothing is inserted.
            Try ' UPDATE CIERRE      '***************
                OpenRS5 = New ADODB.Recordset
                ' This is the same existence query as for apertura, run against the cierre table.
                OpenRS5.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If OpenRS5.EOF = False Then  ' UPDATE
                    ' This is a single UPDATE with no per-statement handler. If it throws, the
                    ' Catch below closes OpenRS5 and logs the error.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'")
                End If

                If Not OpenRS5 Is Nothing Then
                    If OpenRS5.State > 0 Then
                        OpenRS5.Close()
                    End If
                    OpenRS5 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not OpenRS5 Is Nothing Then
                    If OpenRS5.State > 0 Then
                        OpenRS5.Close()
                    End If
                    OpenRS5 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - cierre - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' Marks the schedule row as open and not closed. As with cierre, a missing horario row
            ' is left missing.
            Try ' UPDATE HORARIO ************
                OpenRS4 = New ADODB.Recordset
                ' This existence check uses the same cuenta_mst and num_part keys as the other
                ' tables.
                OpenRS4.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If OpenRS4.EOF = False Then  ' UPDATE
                    ' Both flags are set in one statement, so the row never shows apertura and
                    ' cierre set at the same time from this path.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'")
                End If

                If Not OpenRS4 Is Nothing Then
                    If OpenRS4.State > 0 Then
                        OpenRS4.Close()
                    End If
                    OpenRS4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not OpenRS4 Is Nothing Then
                    If OpenRS4.State > 0 Then
                        OpenRS4.Close()
                    End If
                    OpenRS4 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - horario - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' Called with three codes, elim_tmp first hands every matching temporales row to
            ' reg_lv1_tmp_id and deletes them only if at least one was recorded. It has its own
            ' error handling, so a failure there does not skip the autotest step.
            elim_tmp(cuenta_m5, num_part_m5, nom_cuenta_m5, particion_m5, "APNR", "RPAP", "CINB") ' Eliminar CINB Cierre Incorrecto, RPAP CLuster de Aperturas y APNR aperturas no Requeridas

            ' Restarts the self-test timing, but only for rows whose sincronico column reads
            ' "False".
            Try ' UPDATE AUTOTEST      '***************
                OpenRS6 = New ADODB.Recordset
                ' select * is used because the sincronico column is read below. Only the first
                ' returned row is examined.
                OpenRS6.Open("select * from autotest where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' AndAlso stops at the first failing test. An empty result, a null sincronico or
                ' any value whose text is not exactly "False" (a Boolean False gives "False")
                ' leaves the row untouched.
                If OpenRS6.EOF = False AndAlso Not IsDBNull(OpenRS6.Fields("sincronico").Value) AndAlso OpenRS6.Fields("sincronico").Value.ToString = "False" Then  ' Si autotest asincronico
                    ' Resets temp1 to '0' and stamps hor_ini and fecha with the current local
                    ' time. Converting Now to UTC and back gives local time again. The formats
                    ' give text such as "14:05:09", plus a two-digit day, two-digit month and
                    ' four-digit year separated by slashes.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_m5(cuenta_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "'")
                End If
                ' This cleanup matches the other steps. The autotest error message logged below
                ' carries no account details.
                If Not OpenRS6 Is Nothing Then
                    If OpenRS6.State > 0 Then
                        OpenRS6.Close()
                    End If
                    OpenRS6 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not OpenRS6 Is Nothing Then
                    If OpenRS6.State > 0 Then
                        OpenRS6.Close()
                    End If
                    OpenRS6 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Reached only by exceptions the inner handlers did not catch, for example one thrown
            ' while closing a recordset or logging inside them. Every recordset still set is
            ' closed before the error is logged.
            Err.Clear()
            If Not OpenRS3 Is Nothing Then
                If OpenRS3.State > 0 Then
                    OpenRS3.Close()
                End If
                OpenRS3 = Nothing
            End If
            If Not OpenRS5 Is Nothing Then
                If OpenRS5.State > 0 Then
                    OpenRS5.Close()
                End If
                OpenRS5 = Nothing
            End If
            If Not OpenRS4 Is Nothing Then
                If OpenRS4.State > 0 Then
                    OpenRS4.Close()
                End If
                OpenRS4 = Nothing
            End If
            If Not OpenRS6 Is Nothing Then
                If OpenRS6.State > 0 Then
                    OpenRS6.Close()
                End If
                OpenRS6 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - varios_apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try
    End Function

    '********************************  FUNCION REGISTRO EN HISTORICO PARA REG_LV1_TMP  ***********************************************************
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m5 As String, ByVal num_part_m5 As String, ByVal particion_m5 As String, ByVal nom_cuenta_m5 As String, ByVal codigo1_m5 As String, ByVal codigo2_m5 As String, ByVal codigo3_m5 As String) As Boolean

        ' One recordset variable is reused for up to three queries. Each block closes it and sets
        ' it to Nothing before the next block assigns a new one.
        Dim OpenRS2_m8 As ADODB.Recordset
        Dim fallo_tmp_m5 As Boolean = False
        ' The function returns False unless at least one temporales row is passed to hist_dat_id.
        reg_lv1_tmp_id = False
        Try
            Try
                OpenRS2_m8 = New ADODB.Recordset

                ' The first code is always queried, even when it is empty. The second and third
                ' codes are queried only when they are non-empty.
                OpenRS2_m8.Open("select * from temporales where cuenta_mst = '" & sql_m5(cuenta_mst_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "' and codigo = '" & sql_m5(codigo1_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Every matching row is processed, not just the first one. MoveNext at the end of
                ' the loop moves to the next row until EOF is reached.
                While OpenRS2_m8.EOF = False
                    ' Only the exact value "English" selects the English source label. Any other
                    ' value of idioma, including an empty one, selects the Spanish label. The
                    ' fourteen-element array is otherwise the same in both branches.
                    If idioma = "English" Then  '*******************************************************************************************************************************
                        ' Each field is converted with ToString, so a null column arrives as an
                        ' empty string. The last element is always Nothing.
                        hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Automatic Registration System", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                    Else  ' ************************************************************************************************************************************ English
                        hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Registro Automático del Sistema", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                        ' ************************************************************************************************************************************ Español
                    End If
                    ' The result is set after each call, so one recorded row from any of the three
                    ' codes is enough to return True when no lookup or copy fails. For example, with
                    ' codes "APNR", "RPAP" and "CINB" and a single RPAP row, the first query finds
                    ' nothing, the second sets True and the third finds nothing.
                    reg_lv1_tmp_id = True
                    OpenRS2_m8.MoveNext()
                End While
                ' The recordset is closed after the loop so the next block can reuse the variable.
                If Not OpenRS2_m8 Is Nothing Then
                    If OpenRS2_m8.State > 0 Then
                        OpenRS2_m8.Close()
                    End If
                    OpenRS2_m8 = Nothing
                End If
            Catch ex As Exception
                ' A failure in the first query is logged with the label "codigo 1". Execution then
                ' moves on to the second code, so later codes are still recorded.
                Err.Clear()
                If Not OpenRS2_m8 Is Nothing Then
                    If OpenRS2_m8.State > 0 Then
                        OpenRS2_m8.Close()
                    End If
                    OpenRS2_m8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                fallo_tmp_m5 = True
            End Try

            ' An empty second code skips this query completely, so callers can pass "" for codes
            ' they do not use.
            If codigo2_m5 <> "" Then
                Try
                    OpenRS2_m8 = New ADODB.Recordset
                    ' This is the same query and copy loop as above, filtered on the second code.
                    ' Errors are logged with the label "codigo 2".
                    OpenRS2_m8.Open("select * from temporales where cuenta_mst = '" & sql_m5(cuenta_mst_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "' and codigo = '" & sql_m5(codigo2_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While OpenRS2_m8.EOF = False
                        If idioma = "English" Then  '*******************************************************************************************************************************
                            hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Automatic Registration System", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                        Else  '**************************************************************************************************************************************** English
                            hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Registro Automático del Sistema", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                            '**************************************************************************************************************************************** Español
                        End If
                        reg_lv1_tmp_id = True
                        OpenRS2_m8.MoveNext()
                    End While
                    If Not OpenRS2_m8 Is Nothing Then
                        If OpenRS2_m8.State > 0 Then
                            OpenRS2_m8.Close()
                        End If
                        OpenRS2_m8 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not OpenRS2_m8 Is Nothing Then
                        If OpenRS2_m8.State > 0 Then
                            OpenRS2_m8.Close()
                        End If
                        OpenRS2_m8 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    fallo_tmp_m5 = True
                End Try
            End If

            ' This is the third-code pass. It repeats the same logic and logs errors with the
            ' label "codigo 3".
            If codigo3_m5 <> "" Then
                Try
                    OpenRS2_m8 = New ADODB.Recordset
                    OpenRS2_m8.Open("select * from temporales where cuenta_mst = '" & sql_m5(cuenta_mst_m5) & "' and num_part = '" & sql_m5(num_part_m5) & "' and codigo = '" & sql_m5(codigo3_m5) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While OpenRS2_m8.EOF = False
                        If idioma = "English" Then  '*****************************************************************************************************************************************
                            hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Automatic Registration System", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                        Else  '********************************************************************************************************************************************************** English
                            hist_dat_id({OpenRS2_m8.Fields("cuenta_mst").Value.ToString, OpenRS2_m8.Fields("num_part").Value.ToString, OpenRS2_m8.Fields("codigo").Value.ToString, OpenRS2_m8.Fields("tipo").Value.ToString, OpenRS2_m8.Fields("prioridad").Value.ToString, OpenRS2_m8.Fields("descripcion").Value.ToString, OpenRS2_m8.Fields("nom_cuenta").Value.ToString, OpenRS2_m8.Fields("particion").Value.ToString, OpenRS2_m8.Fields("hora").Value.ToString, OpenRS2_m8.Fields("fecha").Value.ToString, "Registro Automático del Sistema", OpenRS2_m8.Fields("receptor").Value.ToString, OpenRS2_m8.Fields("linea").Value.ToString, Nothing})
                            '********************************************************************************************************************************************************** Español
                        End If
                        reg_lv1_tmp_id = True
                        OpenRS2_m8.MoveNext()
                    End While
                    If Not OpenRS2_m8 Is Nothing Then
                        If OpenRS2_m8.State > 0 Then
                            OpenRS2_m8.Close()
                        End If
                        OpenRS2_m8 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not OpenRS2_m8 Is Nothing Then
                        If OpenRS2_m8.State > 0 Then
                            OpenRS2_m8.Close()
                        End If
                        OpenRS2_m8 = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
                    fallo_tmp_m5 = True
                End Try
            End If

        Catch ex As Exception
            ' This outer handler catches only what the three inner handlers let through, and
            ' closes the shared recordset if it is still open.
            Err.Clear()
            If Not OpenRS2_m8 Is Nothing Then
                If OpenRS2_m8.State > 0 Then
                    OpenRS2_m8.Close()
                End If
                OpenRS2_m8 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - - reg_lv1_tmp_id - " & cuenta_mst_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try
        If fallo_tmp_m5 Then reg_lv1_tmp_id = False
    End Function

    '********************************************   FUNCION ELIMINAR DE TEMPORALES DE TODAS LAS PARTICIONES  **********************************************
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m5 As String, ByVal num_part_elim_tmp_m5 As String, ByVal nom_cuenta_elim_tmp_m5 As String, ByVal particion_elim_tmp_m5 As String, ByVal codigo1_elim_tmp_m5 As String, ByVal codigo2_elim_tmp_m5 As String, ByVal codigo3_elim_tmp_m5 As String) As Boolean

        ' The delete depends on the value reg_lv1_tmp_id returns, so rows are copied first and
        ' removed afterwards. When nothing is recorded, for example because no rows matched or the
        ' first query failed, the temporales rows stay in place.
        Try
            ' The arguments are passed on with name and partition swapped into the order
            ' reg_lv1_tmp_id declares: partition before name.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m5, num_part_elim_tmp_m5, particion_elim_tmp_m5, nom_cuenta_elim_tmp_m5, codigo1_elim_tmp_m5, codigo2_elim_tmp_m5, codigo3_elim_tmp_m5) = True Then
                ' In SQL, AND binds tighter than OR, so the WHERE clause is three groups. Each
                ' group matches the account, the partition number and one of the three codes. With
                ' "APNR", "RPAP" and "CINB", rows with any of those codes for this account and
                ' partition are removed in one statement.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_m5(codigo1_elim_tmp_m5) & "' or cuenta_mst = '" & sql_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_m5(codigo2_elim_tmp_m5) & "' or cuenta_mst = '" & sql_m5(cuenta_mst_elim_tmp_m5) & "' and num_part = '" & sql_m5(num_part_elim_tmp_m5) & "' and codigo = '" & sql_m5(codigo3_elim_tmp_m5) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' Only the first code is written to the service event log. The full context, including
            ' the partition, goes to errors_log.
            eventlog_control.WriteEntry(" Module2.5 - elim_tmp " & codigo1_elim_tmp_m5)
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - - elim_tmp - " & cuenta_mst_elim_tmp_m5 & " - " & nom_cuenta_elim_tmp_m5 & " num_part: " & num_part_elim_tmp_m5 & " codigo: " & codigo1_elim_tmp_m5 & " particion:" & particion_elim_tmp_m5)
        End Try
    End Function

    ' Duplica las comillas simples para usar el valor dentro de un literal SQL
    Private Function sql_m5(ByVal valor As String) As String
        ' Each single quote becomes two, so a value such as a'b is written as a''b and stays
        ' inside the surrounding SQL string literal.
        Return Replace(valor, "'", "''")
    End Function
End Module
