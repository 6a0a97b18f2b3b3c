' Records that a partition has been opened, across several tables. The main routine first sets the
' apertura flag to '1', inserting the row if it is missing, and stores fecha_mon and hora_mon with
' it. It then sets cierre to '0' and sets horario to apertura '1', cierre '0'. Next it asks
' elim_tmp to move the pending APNR, RPAP and CINB rows out of temporales. elim_tmp first calls
' reg_lv1_tmp_id, which copies each matching row to hist_dat_id_m8, and deletes the rows only when
' that copy reports success. Last, it restarts the autotest timer. Each table step has its own
' Try, so a failure is logged and the next step still runs. Every interpolated value passes
' through sql_txt_m8.
Partial Module Module2_8

    '*************************************************************************************************************
    '*     APERTURA -   Gestión de cambios de estado en la particion (apertura) 
    Private Function varios_apertura(ByVal cuenta_m8 As String, ByVal num_part_m8 As String, ByVal nom_cuenta_m8 As String, ByVal particion_m8 As String) As Boolean

        ' The four recordsets are declared at function level, not inside their Try blocks, so the
        ' outer Catch can still reach and close any that an inner step left open.
        Dim recordset_apertura As ADODB.Recordset
        Dim recordset_cierre As ADODB.Recordset
        Dim rstHor As ADODB.Recordset
        Dim rstAutotest As ADODB.Recordset

        ' The outer Try only catches what escapes the per-table Try blocks below. Each of those
        ' logs its own error and lets the following tables be processed.
        Try

            '* Tabla apertura.
            Try
                '* Abriendo recordset apertura
                recordset_apertura = New ADODB.Recordset
                ' The recordset only checks whether the row exists. It is read-only, so all changes go
                ' through dbs.Execute.
                recordset_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' EOF being False means at least one apertura row exists for this account and
                ' partition number, so it is updated in place. Otherwise a new row is inserted
                ' with apertura already '1'.
                If recordset_apertura.EOF = False Then

                    ' This nested Try keeps a failed UPDATE apart from a failed Open, so the log
                    ' text can name the statement that failed.
                    Try
                        '* Actualizando apertura.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_txt_m8(fecha_mon) & "', hora = '" & sql_txt_m8(hora_mon) & "' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")

                    Catch ex As Exception
                        ' Err.Clear resets the legacy VB Err object. The .NET exception itself is
                        ' still reported through errors_log below.
                        Err.Clear()
                        '* Control de errores.
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - apertura - Update" & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

                    End Try

                Else '* Si no es EOF

                    ' Only the INSERT writes nom_cuenta and particion. The UPDATE branch leaves
                    ' those columns as they were when the row was first created.
                    Try
                        '* Insertando si no existe la partición apertura.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_txt_m8(cuenta_m8) & "','" & sql_txt_m8(num_part_m8) & "','1','" & sql_txt_m8(nom_cuenta_m8) & "','" & sql_txt_m8(particion_m8) & "','" & sql_txt_m8(fecha_mon) & "','" & sql_txt_m8(hora_mon) & "')")

                    Catch ex As Exception
                        Err.Clear()
                        '* Control de errores.
                        errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - apertura - Insert into" & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

                    End Try

                End If

                ' State greater than zero means the recordset is still open, because a closed
                ' state is zero. Close is called only then, and the variable is set to Nothing so
                ' the outer Catch will not try to close it again.
                If Not recordset_apertura Is Nothing Then

                    If recordset_apertura.State > 0 Then
                        recordset_apertura.Close()
                    End If

                    recordset_apertura = Nothing

                End If

            Catch ex As Exception
                Err.Clear()

                ' When Open itself threw, the object exists but its State is still zero, so this
                ' path sets it to Nothing without calling Close.
                If Not recordset_apertura Is Nothing Then

                    If recordset_apertura.State > 0 Then
                        recordset_apertura.Close()
                    End If

                    recordset_apertura = Nothing

                End If
                '* Control de errores.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

            End Try

            '* Tabla cierre.
            Try
                '* Abriendo recordset cierre
                recordset_cierre = New ADODB.Recordset
                ' Unlike apertura, a missing cierre row is never created. With no row, this step
                ' does nothing.
                recordset_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Every cierre row for this account and partition number gets cierre '0', so the
                ' partition no longer shows as closed.
                If recordset_cierre.EOF = False Then
                    '* Poniendo a 0 el cierre. 
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")

                End If

                If Not recordset_cierre Is Nothing Then

                    If recordset_cierre.State > 0 Then
                        recordset_cierre.Close()
                    End If

                    recordset_cierre = Nothing

                End If

            Catch ex As Exception
                Err.Clear()

                If Not recordset_cierre Is Nothing Then

                    If recordset_cierre.State > 0 Then
                        recordset_cierre.Close()
                    End If

                    recordset_cierre = Nothing

                End If
                '* Control de errores.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - cierre - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

            End Try


            '* Tabla horario.
            Try
                '* Abriendo recordset horario 
                rstHor = New ADODB.Recordset
                ' horario is also update-only. An account without a horario row is skipped here.
                rstHor.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' One statement sets apertura '1' and cierre '0' together, so the two flags in
                ' horario never disagree after this step.
                If rstHor.EOF = False Then
                    '* Actualizando horario.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")

                End If

                If Not rstHor Is Nothing Then

                    If rstHor.State > 0 Then
                        rstHor.Close()
                    End If

                    rstHor = Nothing

                End If

            Catch ex As Exception
                Err.Clear()

                If Not rstHor Is Nothing Then

                    If rstHor.State > 0 Then
                        rstHor.Close()
                    End If

                    rstHor = Nothing

                End If
                '* Control de errores.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - horario - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

            End Try

            '* Eliminando Tipos de Datos
            elim_tmp(cuenta_m8, num_part_m8, nom_cuenta_m8, particion_m8, "APNR", "RPAP", "CINB")

            '* Tabla autotest.
            Try
                '* Abriendo recordset autotest 
                rstAutotest = New ADODB.Recordset
                ' The query selects all columns because the sincronico column is needed below.
                ' Before this step, elim_tmp has already run for the codes APNR, RPAP and CINB.
                rstAutotest.Open("select * from autotest where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rstAutotest.EOF = False Then

                    ' A NULL sincronico leaves the timer untouched. The check must come first
                    ' because ToString on DBNull would not yield "False".
                    If IsDBNull(rstAutotest.Fields("sincronico").Value) = False Then
                        ' The match is on the text "False", so a Boolean field holding False
                        ' qualifies, and True or any other text skips it. When it matches, temp1
                        ' is reset to '0', and hor_ini and fecha get the current local time
                        ' formatted as HH:mm:ss and dd/MM/yyyy. The UTC round trip ends back at
                        ' local time.
                        If rstAutotest.Fields("sincronico").Value.ToString = "False" Then
                            '* Actualizando el temporizador de test de comunicacion.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt_m8(cuenta_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "'")

                        End If
                    End If

                End If

                ' The same close-if-open cleanup as the apertura step applies here. It runs
                ' whether or not the UPDATE was issued.
                If Not rstAutotest Is Nothing Then

                    If rstAutotest.State > 0 Then
                        rstAutotest.Close()
                    End If

                    rstAutotest = Nothing

                End If

            Catch ex As Exception
                ' The log text for this step carries no account or partition details, unlike the
                ' other steps.
                Err.Clear()

                If Not rstAutotest Is Nothing Then

                    If rstAutotest.State > 0 Then
                        rstAutotest.Close()
                    End If

                    rstAutotest = Nothing

                End If
                '* Control de errores.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' This last-resort cleanup checks each of the four recordsets. Those already closed by
            ' their own step were set to Nothing, so they are skipped here.
            Err.Clear()

            If Not recordset_apertura Is Nothing Then

                If recordset_apertura.State > 0 Then
                    recordset_apertura.Close()
                End If

                recordset_apertura = Nothing

            End If

            If Not recordset_cierre Is Nothing Then

                If recordset_cierre.State > 0 Then
                    recordset_cierre.Close()
                End If

                recordset_cierre = Nothing

            End If

            If Not rstHor Is Nothing Then

                If rstHor.State > 0 Then
                    rstHor.Close()
                End If

                rstHor = Nothing

            End If

            If Not rstAutotest Is Nothing Then

                If rstAutotest.State > 0 Then
                    rstAutotest.Close()
                End If

                rstAutotest = Nothing

            End If
            '* Control de errores.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - varios_apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

        End Try

    End Function

    '********************************************************************************
    '* Función: Históricos de eventos.
    '2019-02-15-11-48
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m8 As String, ByVal num_part_m8 As String, ByVal particion_m8 As String, ByVal nom_cuenta_m8 As String, ByVal codigo1_m8 As String, ByVal codigo2_m8 As String, ByVal codigo3_m8 As String) As Boolean

        ' Starts False and becomes True once any row, for any of the three codes, has been handed
        ' to hist_dat_id_m8; a failed lookup or copy sets it back to False at the end. elim_tmp
        ' uses this result to decide whether to delete.
        reg_lv1_tmp_id = False

        ' One recordset variable is reused for all three codes. Each block closes it and sets it
        ' to Nothing before the next block creates a new one.
        Dim rstReponer As ADODB.Recordset
        ' This flag is set by any failed query or copy, and checked only at the end of the
        ' function, so every code is still processed first.
        Dim fallo_tmp_m8 As Boolean = False

        Try

            Try
                rstReponer = New ADODB.Recordset
                ' This reads every temporales row for the account, partition number and first
                ' code. Unlike codes 2 and 3, the first code is queried even when it is empty.
                rstReponer.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo1_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Each row is handed to hist_dat_id_m8 one at a time, so three matching rows mean
                ' three history calls.
                While rstReponer.EOF = False

                    'Ini: 2019-02-15-11-48
                    If (idioma = "English") Then

                        ' idioma must equal exactly "English" for this branch; any other value
                        ' uses the Spanish text. The array has 14 elements: ten table fields in a
                        ' fixed order, the operator text, receptor, linea and a trailing Nothing.
                        ' hist_dat_id_m8 relies on that position order.
                        hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Automatic Registration System", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                    Else

                        hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                    End If
                    'Fin: 2019-02-15-11-48

                    reg_lv1_tmp_id = True

                    ' Without MoveNext, EOF would never turn True and the loop would not end.
                    rstReponer.MoveNext()

                End While

                ' The recordset is closed after the loop so the next code's block can assign a
                ' fresh one.
                If Not rstReponer Is Nothing Then

                    If rstReponer.State > 0 Then
                        rstReponer.Close()
                    End If

                    rstReponer = Nothing

                End If

            Catch ex As Exception
                Err.Clear()

                If Not rstReponer Is Nothing Then

                    If rstReponer.State > 0 Then
                        rstReponer.Close()
                    End If

                    rstReponer = Nothing

                End If
                '* Control de errores.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                ' A failure, whether in Open or inside hist_dat_id_m8 part-way through the rows,
                ' makes the final result False. In that case elim_tmp deletes nothing and the rows
                ' stay in temporales.
                fallo_tmp_m8 = True

            End Try

            ' An empty second code skips its query entirely. varios_apertura passes RPAP here, so
            ' the query runs for that caller.
            If codigo2_m8 <> "" Then

                Try
                    ' A new recordset is needed because the previous one was closed and set to
                    ' Nothing.
                    rstReponer = New ADODB.Recordset
                    rstReponer.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo2_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While rstReponer.EOF = False

                        'Ini: 2019-02-15-11-48
                        If (idioma = "English") Then

                            hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Automatic Registration System", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                        Else

                            hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                        End If
                        'Fin: 2019-02-15-11-48

                        reg_lv1_tmp_id = True

                        rstReponer.MoveNext()

                    End While

                    If Not rstReponer Is Nothing Then

                        If rstReponer.State > 0 Then
                            rstReponer.Close()
                        End If

                        rstReponer = Nothing

                    End If

                Catch ex As Exception
                    Err.Clear()

                    If Not rstReponer Is Nothing Then

                        If rstReponer.State > 0 Then
                            rstReponer.Close()
                        End If

                        rstReponer = Nothing

                    End If
                    '* Control de errores.
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                    ' This has the same effect as the first code's failure flag: the result
                    ' becomes False even if other codes copied rows.
                    fallo_tmp_m8 = True

                End Try

            End If

            ' The third code follows the same rule: empty means no query. varios_apertura passes
            ' CINB here.
            If codigo3_m8 <> "" Then

                Try
                    rstReponer = New ADODB.Recordset
                    rstReponer.Open("select * from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_m8) & "' and num_part = '" & sql_txt_m8(num_part_m8) & "' and codigo = '" & sql_txt_m8(codigo3_m8) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While rstReponer.EOF = False

                        'Ini: 2019-02-15-11-48
                        If (idioma = "English") Then

                            hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Automatic Registration System", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                        Else

                            hist_dat_id_m8(New String() {rstReponer.Fields("cuenta_mst").Value.ToString, rstReponer.Fields("num_part").Value.ToString, rstReponer.Fields("codigo").Value.ToString, rstReponer.Fields("tipo").Value.ToString, rstReponer.Fields("prioridad").Value.ToString, rstReponer.Fields("descripcion").Value.ToString, rstReponer.Fields("nom_cuenta").Value.ToString, rstReponer.Fields("particion").Value.ToString, rstReponer.Fields("hora").Value.ToString, rstReponer.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rstReponer.Fields("receptor").Value.ToString, rstReponer.Fields("linea").Value.ToString, Nothing})

                        End If
                        'Fin: 2019-02-15-11-48

                        reg_lv1_tmp_id = True

                        rstReponer.MoveNext()

                    End While

                    If Not rstReponer Is Nothing Then

                        If rstReponer.State > 0 Then
                            rstReponer.Close()
                        End If

                        rstReponer = Nothing

                    End If

                Catch ex As Exception
                    Err.Clear()

                    If Not rstReponer Is Nothing Then

                        If rstReponer.State > 0 Then
                            rstReponer.Close()
                        End If

                        rstReponer = Nothing

                    End If
                    '* Control de errores.
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
                    fallo_tmp_m8 = True

                End Try

            End If

        Catch ex As Exception
            Err.Clear()

            If Not rstReponer Is Nothing Then

                If rstReponer.State > 0 Then
                    rstReponer.Close()
                End If

                rstReponer = Nothing

            End If
            '* Control de errores.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - - reg_lv1_tmp_id - " & cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)

        End Try

        ' Example: the first code copies two rows, so the result is True, but the second code's
        ' query throws, so the flag is set and the result becomes False. If no rows match any code
        ' and nothing fails, the result stays False as well.
        If fallo_tmp_m8 Then reg_lv1_tmp_id = False
    End Function

    '********************************************************************************
    '* Función: Eliminar evento existente de Temporales.
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m8 As String, ByVal num_part_elim_tmp_m8 As String, ByVal nom_cuenta_elim_tmp_m8 As String, ByVal particion_elim_tmp_m8 As String, ByVal codigo1_elim_tmp_m8 As String, ByVal codigo2_elim_tmp_m8 As String, ByVal codigo3_elim_tmp_m8 As String) As Boolean

        ' Any error in the copy or the delete is logged here, and the function returns without
        ' deleting further.
        Try

            ' The argument order differs between the two functions: reg_lv1_tmp_id takes particion
            ' before nom_cuenta. The values are passed in that order here. Deletion happens only
            ' when at least one row was copied to history and no lookup failed.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m8, num_part_elim_tmp_m8, particion_elim_tmp_m8, nom_cuenta_elim_tmp_m8, codigo1_elim_tmp_m8, codigo2_elim_tmp_m8, codigo3_elim_tmp_m8) = True Then

                ' AND binds tighter than OR, so the condition forms three groups, each requiring
                ' account, partition number and one of the codes. A single statement therefore
                ' removes the rows for all three codes.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo1_elim_tmp_m8) & "' or cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo2_elim_tmp_m8) & "' or cuenta_mst = '" & sql_txt_m8(cuenta_mst_elim_tmp_m8) & "' and num_part = '" & sql_txt_m8(num_part_elim_tmp_m8) & "' and codigo = '" & sql_txt_m8(codigo3_elim_tmp_m8) & "'")

            End If

        Catch ex As Exception
            Err.Clear()
            ' The event log entry names only the first code. The full context goes to errors_log
            ' on the next call.
            eventlog_control.WriteEntry(" Module2.8 - elim_tmp " & codigo1_elim_tmp_m8)
            '* Control de errores.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - - elim_tmp - " & cuenta_mst_elim_tmp_m8 & " - " & nom_cuenta_elim_tmp_m8 & " num_part: " & num_part_elim_tmp_m8 & " codigo: " & codigo1_elim_tmp_m8 & " particion:" & particion_elim_tmp_m8)

        End Try

    End Function

    '* Duplica las comillas simples de un valor de texto para la consulta SQL.
    Private Function sql_txt_m8(ByVal valor_m8 As String) As String
        ' Single quotes are doubled so the value stays inside its quoted SQL literal. For example,
        ' A'B becomes A''B, which the database reads back as A'B.
        Return Replace(valor_m8, "'", "''")
    End Function

End Module
