Imports System.Security.Cryptography
Imports System.Net.Mail

Partial Module Module2

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a single-quoted SQL literal: O'Neil
    ''' becomes O''Neil. Every account, partition, name, code, date and time value in this module
    ''' passes through it before being concatenated into a query.
    ''' </summary>
    Private Function sql_texto_m2(valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Runs five stages in a fixed order: record the opening in apertura, clear the cierre flag,
    ''' mark horario as open, move the pending temporary events into history, and restart the
    ''' autotest timer. Each stage has its own Try, so a failure in one stage is logged with the
    ''' account context and the next stage still runs. The outer Catch only sees errors raised
    ''' outside those inner blocks.
    ''' </summary>
    Private Function varios_apertura(cuenta_m0 As String, num_part_m0 As String, nom_cuenta_m0 As String, particion_m0 As String) As Boolean
        Dim autot As ADODB.Recordset
        Dim autot2 As ADODB.Recordset
        Dim autot3 As ADODB.Recordset
        Dim autotest As ADODB.Recordset

        Try

            Try
                autot = New ADODB.RecordsetClass
                ' The read-only dynamic cursor is used only to test whether a row exists for this
                ' account and partition. No field is read from it.
                autot.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' When an apertura row already exists, only its flag, date and time change. The
                ' stored nom_cuenta and particion are left as they were. fecha_mon and hora_mon
                ' are used as they stand at the moment of the call.
                If autot.EOF = False Then
                    Try
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_texto_m2(fecha_mon) & "', hora = '" & sql_texto_m2(hora_mon) & "' where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the Visual Basic Err object so no stale error is left
                        ' for later code. The log text includes the account, name, partition and
                        ' particion values so the failed row can be found.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - apertura - Update" & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                    End Try
                Else
                    ' When there is no row yet, a new one is inserted carrying the name and
                    ' particion, with apertura '1' and the current fecha_mon/hora_mon. Later
                    ' openings then take the update path above.
                    Try
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_texto_m2(cuenta_m0) & "','" & sql_texto_m2(num_part_m0) & "','1','" & sql_texto_m2(nom_cuenta_m0) & "','" & sql_texto_m2(particion_m0) & "','" & sql_texto_m2(fecha_mon) & "','" & sql_texto_m2(hora_mon) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - apertura - Insert into" & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                    End Try
                End If

                ' An ADODB State of 0 means closed, so Close is called only on an open recordset.
                ' Setting the variable to Nothing afterwards stops the outer Catch from closing it
                ' a second time.
                If Not autot Is Nothing Then
                    If autot.State > 0 Then
                        autot.Close()
                    End If
                    autot = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                ' The same release is repeated here because an exception thrown by Open or by the
                ' EOF test skips the normal close above.
                If Not autot Is Nothing Then
                    If autot.State > 0 Then
                        autot.Close()
                    End If
                    autot = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            Try
                autot2 = New ADODB.RecordsetClass
                ' The cierre stage only updates an existing row. An account and partition with no
                ' cierre row gets none created here.
                autot2.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If autot2.EOF = False Then
                    ' Setting cierre to '0' clears the closed state, so it no longer contradicts
                    ' the apertura '1' written in the first stage.
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'")
                End If

                If Not autot2 Is Nothing Then
                    If autot2.State > 0 Then
                        autot2.Close()
                    End If
                    autot2 = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not autot2 Is Nothing Then
                    If autot2.State > 0 Then
                        autot2.Close()
                    End If
                    autot2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - cierre - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            Try
                autot3 = New ADODB.RecordsetClass
                ' The horario stage has the same existence check. It only updates and never
                ' inserts.
                autot3.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If autot3.EOF = False Then
                    ' Both schedule flags are set in one statement, apertura '1' and cierre '0',
                    ' so the row is never left showing open and closed at once.
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'")
                End If

                If Not autot3 Is Nothing Then
                    If autot3.State > 0 Then
                        autot3.Close()
                    End If
                    autot3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not autot3 Is Nothing Then
                    If autot3.State > 0 Then
                        autot3.Close()
                    End If
                    autot3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - horario - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            ' Moves the temporary events with codes APNR, RPAP and CINB for this account and
            ' partition into history, then deletes them. This call is not wrapped in a Try here;
            ' elim_tmp catches and logs its own exceptions.
            elim_tmp(cuenta_m0, num_part_m0, nom_cuenta_m0, particion_m0, "APNR", "RPAP", "CINB")

            Try
                autotest = New ADODB.RecordsetClass
                ' Reads the whole autotest row because the sincronico column has to be inspected.
                autotest.Open("select * from autotest where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If autotest.EOF = False Then
                    ' A NULL sincronico skips the reset, so only rows with an explicit value take
                    ' part.
                    If Not IsDBNull(autotest.Fields("sincronico").Value) Then
                        ' A Boolean column's value turns into the text "False" through ToString.
                        ' Any other text, "True" included, leaves the timer alone.
                        If CType(autotest.Fields("sincronico").Value, Object).ToString = "False" Then
                            ' Resets temp1 to '0' and restarts the timer from now. Converting to
                            ' UTC and back gives local time again. The time is written as 24-hour
                            ' HH:mm:ss, for example 14:05:09, and the date as day/month/year.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto_m2(cuenta_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "'")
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
                Err.Clear()
                If Not autotest Is Nothing Then
                    If autotest.State > 0 Then
                        autotest.Close()
                    End If
                    autotest = Nothing
                End If
                ' Only the stage name goes into this log message, unlike the other stages, which
                ' also add the account context.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Only a recordset that an inner block could not release is still set at this point.
            ' The inner handlers close each one and set it to Nothing, so here each is checked
            ' before closing.
            Err.Clear()
            If Not autot Is Nothing Then
                If autot.State > 0 Then
                    autot.Close()
                End If
                autot = Nothing
            End If
            If Not autot2 Is Nothing Then
                If autot2.State > 0 Then
                    autot2.Close()
                End If
                autot2 = Nothing
            End If
            If Not autot3 Is Nothing Then
                If autot3.State > 0 Then
                    autot3.Close()
                End If
                autot3 = Nothing
            End If
            If Not autotest Is Nothing Then
                If autotest.State > 0 Then
                    autotest.Close()
                End If
                autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try

    End Function

    ''' <summary>
    ''' Copies every temporales row for the account, partition and up to three event codes into
    ''' history through hist_dat_id_m0. The result is True when at least one row was found and
    ''' passed on for any code and no query failed. It is False when none was found, or when any
    ''' query failed, so that the caller leaves the temporary rows in place.
    ''' </summary>
    Private Function reg_lv1_tmp_id(cuenta_mst_m0 As String, num_part_m0 As String, particion_m0 As String, nom_cuenta_m0 As String, codigo1_m0 As String, codigo2_m0 As String, codigo3_m0 As String) As Boolean

        reg_lv1_tmp_id = False

        Dim consult_t_elim As ADODB.Recordset
        Dim fallo_tmp_m0 As Boolean = False

        Try

            Try
                consult_t_elim = New ADODB.RecordsetClass
                ' The first code is always queried, even when it is empty. The second and third
                ' codes are queried only when they are not empty.
                consult_t_elim.Open("select * from temporales where cuenta_mst = '" & sql_texto_m2(cuenta_mst_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "' and codigo = '" & sql_texto_m2(codigo1_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Every matching row is handled, not just the first, so duplicate temporary events
                ' for one code are all copied.
                While Not consult_t_elim.EOF
                    ' Only the exact text "English" picks the English label. Any other idioma
                    ' value, including empty, gives the Spanish label.
                    If idioma = "English" Then
                        ' The array has 14 elements: cuenta_mst, num_part, codigo, tipo,
                        ' prioridad, descripcion, nom_cuenta, particion, hora, fecha, the fixed
                        ' system label, receptor, linea, and a final Nothing. A NULL column comes
                        ' in as DBNull, whose ToString is an empty string, so such fields pass on
                        ' as "".
                        hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Automatic Registration System", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                    Else
                        hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Registro Automático del Sistema", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                    End If

                    ' Once the flag is True it stays True, unless any code's query throws, which
                    ' sets it back to False at the end so the caller deletes nothing.
                    reg_lv1_tmp_id = True
                    consult_t_elim.MoveNext()
                End While

                If Not consult_t_elim Is Nothing Then
                    If consult_t_elim.State > 0 Then
                        consult_t_elim.Close()
                    End If
                    consult_t_elim = Nothing
                End If

            Catch ex As Exception
                ' A failed read for the first code is logged and skipped. The second and third
                ' codes are still processed.
                Err.Clear()
                If Not consult_t_elim Is Nothing Then
                    If consult_t_elim.State > 0 Then
                        consult_t_elim.Close()
                    End If
                    consult_t_elim = Nothing
                End If
                fallo_tmp_m0 = True
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            ' An empty second code means it was not supplied, so no query is run for it.
            If codigo2_m0 <> "" Then

                Try
                    consult_t_elim = New ADODB.RecordsetClass
                    consult_t_elim.Open("select * from temporales where cuenta_mst = '" & sql_texto_m2(cuenta_mst_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "' and codigo = '" & sql_texto_m2(codigo2_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    ' This loop repeats the first code's handling unchanged, including the
                    ' language choice and the True flag.
                    While Not consult_t_elim.EOF
                        If idioma = "English" Then
                            hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Automatic Registration System", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                        Else
                            hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Registro Automático del Sistema", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                        End If

                        reg_lv1_tmp_id = True
                        consult_t_elim.MoveNext()
                    End While

                    If Not consult_t_elim Is Nothing Then
                        If consult_t_elim.State > 0 Then
                            consult_t_elim.Close()
                        End If
                        consult_t_elim = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not consult_t_elim Is Nothing Then
                        If consult_t_elim.State > 0 Then
                            consult_t_elim.Close()
                        End If
                        consult_t_elim = Nothing
                    End If
                    fallo_tmp_m0 = True
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                End Try

            End If

            ' The third code follows the same rules as the second. It is skipped when empty, and a
            ' failure is logged without undoing the history records already written.
            If codigo3_m0 <> "" Then

                Try
                    consult_t_elim = New ADODB.RecordsetClass
                    consult_t_elim.Open("select * from temporales where cuenta_mst = '" & sql_texto_m2(cuenta_mst_m0) & "' and num_part = '" & sql_texto_m2(num_part_m0) & "' and codigo = '" & sql_texto_m2(codigo3_m0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While Not consult_t_elim.EOF
                        If idioma = "English" Then
                            hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Automatic Registration System", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                        Else
                            hist_dat_id_m0({CType(consult_t_elim.Fields("cuenta_mst").Value, Object).ToString, CType(consult_t_elim.Fields("num_part").Value, Object).ToString, CType(consult_t_elim.Fields("codigo").Value, Object).ToString, CType(consult_t_elim.Fields("tipo").Value, Object).ToString, CType(consult_t_elim.Fields("prioridad").Value, Object).ToString, CType(consult_t_elim.Fields("descripcion").Value, Object).ToString, CType(consult_t_elim.Fields("nom_cuenta").Value, Object).ToString, CType(consult_t_elim.Fields("particion").Value, Object).ToString, CType(consult_t_elim.Fields("hora").Value, Object).ToString, CType(consult_t_elim.Fields("fecha").Value, Object).ToString, "Registro Automático del Sistema", CType(consult_t_elim.Fields("receptor").Value, Object).ToString, CType(consult_t_elim.Fields("linea").Value, Object).ToString, Nothing})
                        End If

                        reg_lv1_tmp_id = True
                        consult_t_elim.MoveNext()
                    End While

                    If Not consult_t_elim Is Nothing Then
                        If consult_t_elim.State > 0 Then
                            consult_t_elim.Close()
                        End If
                        consult_t_elim = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not consult_t_elim Is Nothing Then
                        If consult_t_elim.State > 0 Then
                            consult_t_elim.Close()
                        End If
                        consult_t_elim = Nothing
                    End If
                    fallo_tmp_m0 = True
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                End Try

            End If

        Catch ex As Exception
            ' This only runs for errors outside the three inner blocks. Any recordset left open is
            ' closed before logging.
            Err.Clear()
            If Not consult_t_elim Is Nothing Then
                If consult_t_elim.State > 0 Then
                    consult_t_elim.Close()
                End If
                consult_t_elim = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try

        If fallo_tmp_m0 Then reg_lv1_tmp_id = False

    End Function

    ''' <summary>
    ''' Moves temporary events to history and removes them. Nothing is deleted unless reg_lv1_tmp_id
    ''' has first reported at least one row passed on to history. The name and particion arguments
    ''' are handed to reg_lv1_tmp_id in the opposite order from this signature, matching that
    ''' function's own parameter order.
    ''' </summary>
    Private Function elim_tmp(cuenta_mst_elim_tmp_m0 As String, num_part_elim_tmp_m0 As String, nom_cuenta_elim_tmp_m0 As String, particion_elim_tmp_m0 As String, codigo1_elim_tmp_m0 As String, codigo2_elim_tmp_m0 As String, codigo3_elim_tmp_m0 As String) As Boolean

        Try

            ' The delete depends only on this Boolean. A single code with rows is enough for the
            ' delete below to cover all three codes.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m0, num_part_elim_tmp_m0, particion_elim_tmp_m0, nom_cuenta_elim_tmp_m0, codigo1_elim_tmp_m0, codigo2_elim_tmp_m0, codigo3_elim_tmp_m0) Then
                ' SQL gives AND higher precedence than OR, so the condition is three groups of
                ' account AND partition AND code. For example, rows for APNR, RPAP or CINB on this
                ' account and partition are removed, and other accounts are untouched.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_texto_m2(cuenta_mst_elim_tmp_m0) & "' and num_part = '" & sql_texto_m2(num_part_elim_tmp_m0) & "' and codigo = '" & sql_texto_m2(codigo1_elim_tmp_m0) & "' or cuenta_mst = '" & sql_texto_m2(cuenta_mst_elim_tmp_m0) & "' and num_part = '" & sql_texto_m2(num_part_elim_tmp_m0) & "' and codigo = '" & sql_texto_m2(codigo2_elim_tmp_m0) & "' or cuenta_mst = '" & sql_texto_m2(cuenta_mst_elim_tmp_m0) & "' and num_part = '" & sql_texto_m2(num_part_elim_tmp_m0) & "' and codigo = '" & sql_texto_m2(codigo3_elim_tmp_m0) & "'")
            End If

        Catch ex As Exception
            Err.Clear()
            ' The failure goes to the Windows event log with the first code, and also to
            ' errors_log with the full account context.
            eventlog_control.WriteEntry(" Module2.0 - elim_tmp " & codigo1_elim_tmp_m0)
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - - elim_tmp - " & cuenta_mst_elim_tmp_m0 & " - " & nom_cuenta_elim_tmp_m0 & " num_part: " & num_part_elim_tmp_m0 & " codigo: " & codigo1_elim_tmp_m0 & " particion:" & particion_elim_tmp_m0)
        End Try

    End Function

End Module
