Partial Module Module2_2
    ''' <summary>
    ''' Handles a partition's opening in five steps, each in its own Try so a failing step is logged
    ''' and the later steps still run. The steps are: mark the partition open in apertura, clear
    ''' cierre, set the horario flags, move pending temporales with codes APNR, RPAP and CINB into
    ''' history, and restart the autotest timer for non-synchronous panels. All SQL goes through the
    ''' shared dbs connection. Every text value is quote-escaped with Replace, so an account name
    ''' like O'Brien is sent as 'O''Brien'. The Boolean result is never assigned.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String) As Boolean
        ' One recordset per step. Each is closed and set to Nothing inside its own step, so the
        ' outer Catch only finds one still open if an error escaped a step's own handler.
        Dim rs_apt_ As ADODB.Recordset
        Dim rsc_apt_ As ADODB.Recordset
        Dim rsh As ADODB.Recordset
        Dim rsa As ADODB.Recordset

        Try

            Try
                rs_apt_ = New ADODB.Recordset
                ' Existence check keyed on cuenta_mst plus num_part. It decides between update and
                ' insert, so there is at most one apertura row per account and partition.
                rs_apt_.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Existing row: only the open flag and the module-level fecha_mon and hora_mon
                ' change. nom_cuenta and particion keep the values written when the row was first
                ' inserted.
                If rs_apt_.EOF = False Then
                    Try
                        ' A failed update is logged with its own context and does not stop the
                        ' recordset cleanup below or the later steps.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & Replace(fecha_mon, "'", "''") & "', hora = '" & Replace(hora_mon, "'", "''") & "' where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Update" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                Else
                    Try
                        ' First opening for this account and partition, so the row is created with
                        ' the name and partition text. fecha_mon and hora_mon must already hold
                        ' the signal's date and time, because they are written as given.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & Replace(cuenta_m2, "'", "''") & "','" & Replace(num_part_m2, "'", "''") & "','1','" & Replace(nom_cuenta_m2, "'", "''") & "','" & Replace(particion_m2, "'", "''") & "','" & Replace(fecha_mon, "'", "''") & "','" & Replace(hora_mon, "'", "''") & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Insert into" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                End If
                ' Cleanup on the normal path. State greater than zero means the recordset is still
                ' open, and Close on a closed recordset would raise.
                If Not rs_apt_ Is Nothing Then
                    If rs_apt_.State > 0 Then
                        rs_apt_.Close()

                    End If
                    rs_apt_ = Nothing
                End If
            Catch ex As Exception
                ' Reached when the select itself fails. The insert and update handlers catch their
                ' own errors, so they do not land here.
                Err.Clear()
                If Not rs_apt_ Is Nothing Then
                    If rs_apt_.State > 0 Then
                        rs_apt_.Close()

                    End If
                    rs_apt_ = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            Try
                rsc_apt_ = New ADODB.Recordset
                ' A cierre row is only cleared, never created. An account with no cierre row gets
                ' no change here, and the step is silent.
                rsc_apt_.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsc_apt_.EOF = False Then
                    ' Sets cierre to '0' so the partition no longer reads as closed after this
                    ' opening.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'")
                End If
                If Not rsc_apt_ Is Nothing Then
                    If rsc_apt_.State > 0 Then
                        rsc_apt_.Close()

                    End If
                    rsc_apt_ = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rsc_apt_ Is Nothing Then
                    If rsc_apt_.State > 0 Then
                        rsc_apt_.Close()

                    End If
                    rsc_apt_ = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            Try

                rsh = New ADODB.Recordset
                ' Same pattern for the schedule table: the row is looked up first, and only an
                ' existing row is updated.
                rsh.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsh.EOF = False Then
                    ' Both flags are written in one statement so the schedule row never shows open
                    ' and closed at once.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'")
                End If
                If Not rsh Is Nothing Then
                    If rsh.State > 0 Then
                        rsh.Close()

                    End If
                    rsh = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rsh Is Nothing Then
                    If rsh.State > 0 Then
                        rsh.Close()

                    End If
                    rsh = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            ' Moves the pending temporales for the three opening-related codes into history and
            ' then deletes them. The argument order here is account, partition number, name,
            ' partition text, which is what elim_tmp expects.
            elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "APNR", "RPAP", "CINB")


            Try
                rsa = New ADODB.Recordset
                ' Reads every column because the sincronico flag is checked below.
                rsa.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsa.EOF = False Then
                    ' A null sincronico skips the restart, which is the same result as a
                    ' synchronous panel.
                    If IsDBNull(rsa.Fields("sincronico").Value) = False Then
                        ' Compares the text form of the field. A Boolean column gives "False", and
                        ' a text column must hold exactly that spelling. Any other value, such as
                        ' "0" or "false", leaves the timer alone.
                        If rsa.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the self-test count: temp1 goes back to '0', and the start
                            ' time and date become the current local time. Converting to universal
                            ' time and back yields local time again, and formatting 9:05:03 in the
                            ' morning gives "09:05:03", with the date as dd/MM/yyyy.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'")
                        End If
                    End If
                End If
                If Not rsa Is Nothing Then
                    If rsa.State > 0 Then
                        rsa.Close()

                    End If
                    rsa = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rsa Is Nothing Then
                    If rsa.State > 0 Then
                        rsa.Close()

                    End If
                    rsa = Nothing
                End If
                ' Unlike the other steps, this log entry has no account context.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - autotest")
            End Try


        Catch ex As Exception
            ' Last-resort handler. It closes whichever recordset is still open so no connection
            ' resource is left held, then logs once with the account context.
            Err.Clear()
            If Not rs_apt_ Is Nothing Then
                If rs_apt_.State > 0 Then
                    rs_apt_.Close()

                End If
                rs_apt_ = Nothing
            End If

            If Not rsc_apt_ Is Nothing Then
                If rsc_apt_.State > 0 Then
                    rsc_apt_.Close()

                End If
                rsc_apt_ = Nothing
            End If

            If Not rsh Is Nothing Then
                If rsh.State > 0 Then
                    rsh.Close()

                End If
                rsh = Nothing
            End If

            If Not rsa Is Nothing Then
                If rsa.State > 0 Then
                    rsa.Close()

                End If
                rsa = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
    End Function

    ''' <summary>
    ''' Copies every temporales row matching the account, partition and each given code into history
    ''' through hist_dat_id, one call per row. It returns True if at least one row was copied for
    ''' any of the three codes and no lookup or copy failed. The caller relies on that result to
    ''' decide whether to delete. Codes two and three are optional and skipped when empty.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m2 As String, ByVal num_part_m2 As String, ByVal particion_m2 As String, ByVal nom_cuenta_m2 As String, ByVal codigo1_m2 As String, ByVal codigo2_m2 As String, ByVal codigo3_m2 As String) As Boolean
        ' False is the result when no code matches any row or any lookup or copy fails.
        reg_lv1_tmp_id = False
        Dim rs_reg_lv1_tmp_id As ADODB.Recordset
        Dim fallo_tmp_m2 As Boolean = False

        Try

            Try
                rs_reg_lv1_tmp_id = New ADODB.Recordset
                ' The first code is always queried, even when it is empty.
                rs_reg_lv1_tmp_id.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "' and codigo = '" & Replace(codigo1_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' One history record per matching row. Field values pass through ToString, so a
                ' null column becomes an empty string in the copied record.
                Do While rs_reg_lv1_tmp_id.EOF = False
                    ' The shared idioma setting only selects the language of the registration
                    ' note. Every other element is taken from the row unchanged.
                    If idioma = "English" Then
                        ' The array order is fixed: account, partition number, code, type,
                        ' priority, description, name, partition, time, date, note, receiver,
                        ' line, then Nothing as the last element. hist_dat_id reads it by
                        ' position, so the order must not change.
                        hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Automatic Registration System", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Set inside the loop. A later failure on any row or code sets the result
                    ' back to False at the end, so a partial copy deletes nothing.
                    reg_lv1_tmp_id = True
                    rs_reg_lv1_tmp_id.MoveNext()
                Loop
                ' The same variable is reused for every code, so it must be closed and released
                ' before the next block opens a new recordset.
                If Not rs_reg_lv1_tmp_id Is Nothing Then
                    If rs_reg_lv1_tmp_id.State > 0 Then
                        rs_reg_lv1_tmp_id.Close()

                    End If
                    rs_reg_lv1_tmp_id = Nothing
                End If
            Catch ex As Exception
                ' An error while reading or copying one code is logged with a "codigo 1" tag, and
                ' the next code is still processed.
                Err.Clear()
                If Not rs_reg_lv1_tmp_id Is Nothing Then
                    If rs_reg_lv1_tmp_id.State > 0 Then
                        rs_reg_lv1_tmp_id.Close()

                    End If
                    rs_reg_lv1_tmp_id = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                fallo_tmp_m2 = True

            End Try


            ' An empty second code skips its query entirely.
            If codigo2_m2 <> "" Then
                Try
                    rs_reg_lv1_tmp_id = New ADODB.Recordset
                    ' Same query and copy loop as for the first code, with only the code value
                    ' changed.
                    rs_reg_lv1_tmp_id.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "' and codigo = '" & Replace(codigo2_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs_reg_lv1_tmp_id.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Automatic Registration System", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_reg_lv1_tmp_id.MoveNext()
                    Loop
                    If Not rs_reg_lv1_tmp_id Is Nothing Then
                        If rs_reg_lv1_tmp_id.State > 0 Then
                            rs_reg_lv1_tmp_id.Close()

                        End If
                        rs_reg_lv1_tmp_id = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_reg_lv1_tmp_id Is Nothing Then
                        If rs_reg_lv1_tmp_id.State > 0 Then
                            rs_reg_lv1_tmp_id.Close()

                        End If
                        rs_reg_lv1_tmp_id = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                End Try
            End If

            ' Third code, handled like the second and skipped when empty.
            If codigo3_m2 <> "" Then
                Try
                    rs_reg_lv1_tmp_id = New ADODB.Recordset
                    rs_reg_lv1_tmp_id.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "' and codigo = '" & Replace(codigo3_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs_reg_lv1_tmp_id.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Automatic Registration System", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {rs_reg_lv1_tmp_id.Fields("cuenta_mst").Value.ToString, rs_reg_lv1_tmp_id.Fields("num_part").Value.ToString, rs_reg_lv1_tmp_id.Fields("codigo").Value.ToString, rs_reg_lv1_tmp_id.Fields("tipo").Value.ToString, rs_reg_lv1_tmp_id.Fields("prioridad").Value.ToString, rs_reg_lv1_tmp_id.Fields("descripcion").Value.ToString, rs_reg_lv1_tmp_id.Fields("nom_cuenta").Value.ToString, rs_reg_lv1_tmp_id.Fields("particion").Value.ToString, rs_reg_lv1_tmp_id.Fields("hora").Value.ToString, rs_reg_lv1_tmp_id.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs_reg_lv1_tmp_id.Fields("receptor").Value.ToString, rs_reg_lv1_tmp_id.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        rs_reg_lv1_tmp_id.MoveNext()
                    Loop
                    If Not rs_reg_lv1_tmp_id Is Nothing Then
                        If rs_reg_lv1_tmp_id.State > 0 Then
                            rs_reg_lv1_tmp_id.Close()

                        End If
                        rs_reg_lv1_tmp_id = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_reg_lv1_tmp_id Is Nothing Then
                        If rs_reg_lv1_tmp_id.State > 0 Then
                            rs_reg_lv1_tmp_id.Close()

                        End If
                        rs_reg_lv1_tmp_id = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                End Try
            End If

        Catch ex As Exception
            ' Only reached by errors outside the per-code handlers. The recordset is closed and
            ' released here too.
            Err.Clear()
            If Not rs_reg_lv1_tmp_id Is Nothing Then
                If rs_reg_lv1_tmp_id.State > 0 Then
                    rs_reg_lv1_tmp_id.Close()

                End If
                rs_reg_lv1_tmp_id = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)

        End Try
        If fallo_tmp_m2 Then reg_lv1_tmp_id = False
    End Function


    ''' <summary>
    ''' Moves temporaries to history and then deletes them. The delete only runs when reg_lv1_tmp_id
    ''' reports that at least one row was copied, so nothing is removed when the copy found or
    ''' copied nothing.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m2 As String, ByVal num_part_elim_tmp_m2 As String, ByVal nom_cuenta_elim_tmp_m2 As String, ByVal particion_elim_tmp_m2 As String, ByVal codigo1_elim_tmp_m2 As String, ByVal codigo2_elim_tmp_m2 As String, ByVal codigo3_elim_tmp_m2 As String) As Boolean

        Try
            ' reg_lv1_tmp_id takes the partition text before the name, which is the reverse of
            ' this function's own parameter order, so the two are swapped here on purpose.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m2, num_part_elim_tmp_m2, particion_elim_tmp_m2, nom_cuenta_elim_tmp_m2, codigo1_elim_tmp_m2, codigo2_elim_tmp_m2, codigo3_elim_tmp_m2) = True Then
                ' AND binds tighter than OR, so the condition reads as three
                ' account-plus-partition-plus-code groups joined by OR. Each group deletes the
                ' rows of one code for this account and partition only. All three codes are
                ' removed in one statement.
                dbs.Execute("delete from temporales where cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m2, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m2, "'", "''") & "' and codigo = '" & Replace(codigo1_elim_tmp_m2, "'", "''") & "' or cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m2, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m2, "'", "''") & "' and codigo = '" & Replace(codigo2_elim_tmp_m2, "'", "''") & "' or cuenta_mst = '" & Replace(cuenta_mst_elim_tmp_m2, "'", "''") & "' and num_part = '" & Replace(num_part_elim_tmp_m2, "'", "''") & "' and codigo = '" & Replace(codigo3_elim_tmp_m2, "'", "''") & "'")
            End If

        Catch ex As Exception
            Err.Clear()
            ' Writes a short entry with the first code to the event log, in addition to the
            ' detailed errors_log record below.
            eventlog_control.WriteEntry(" Module2.2 - elim_tmp " & codigo1_elim_tmp_m2)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - elim_tmp - " & cuenta_mst_elim_tmp_m2 & " - " & nom_cuenta_elim_tmp_m2 & " num_part: " & num_part_elim_tmp_m2 & " codigo: " & codigo1_elim_tmp_m2 & " particion:" & particion_elim_tmp_m2)
        End Try
    End Function

End Module
