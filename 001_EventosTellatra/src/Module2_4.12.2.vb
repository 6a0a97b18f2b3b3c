' Records that one account partition has opened, by writing to several tables over the shared
' ADODB connection dbs, and moves its entries for the open-related codes from temporales into
' history. varios_apertura marks the apertura row as open with fecha_mon and HORA_mon, resets the
' cierre flag and sets the horario flags. It then calls elim_tmp for APNR, RPAP and CINB, and
' finally resets the autotest row when it is not synchronous. elim_tmp relies on reg_lv1_tmp_id to
' copy matching temporales rows to history through hist_dat_id, and deletes them only when that
' copy reports success. SQL is built by concatenation, with sql_txt escaping the account,
' partition, name and code values, and each step logs its own errors through errors_log so one
' failing table does not stop the rest.
Imports System.ServiceProcess
Imports System.Timers
Imports System.Data.OleDb
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Net.Mail
Imports ADODB
Imports System.Configuration.Install

Partial Module Module2_4

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a '...' SQL literal; for example O'Neil
    ''' becomes O''Neil. Only quotes are changed, and every statement in this module passes its
    ''' account, partition, name and code values through here.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String

        Return Replace(valor, "'", "''")

    End Function

    ''' <summary>
    ''' Marks one account partition as open across the apertura, cierre, horario and autotest tables
    ''' and clears its temporales entries for the open-related codes. Each table is handled in its
    ''' own Try, so a failure is logged and the next step still runs. The outer Try only catches
    ''' what escapes those blocks. The name and partition arguments are stored only on insert;
    ''' otherwise they are passed on to elim_tmp or appear in log messages.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String) As Boolean

        ' The four recordsets are declared before the outer Try so the outer Catch can close
        ' whichever one is still open.
        Dim rs_apertura As ADODB.Recordset = Nothing
        Dim rs_cierre As ADODB.Recordset = Nothing
        Dim rs_horario As ADODB.Recordset = Nothing
        Dim rs_autotest As ADODB.Recordset = Nothing

        Try

            'Verifica Tabla apertura.

            Try

                ' The recordset is opened only to test whether a row exists for this account and
                ' partition. Its fields are never read, and the write goes through dbs.Execute
                ' instead.
                rs_apertura = New ADODB.Recordset
                rs_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' An existing row is flagged open and restamped with fecha_mon and HORA_mon;
                ' otherwise a new row is inserted that also carries the name and partition. The
                ' update and the insert each have their own Try, so the log text says which one
                ' failed.
                If rs_apertura.EOF = False Then

                    Try

                        ' fecha_mon and HORA_mon are module-level values concatenated as they
                        ' stand, without passing through sql_txt.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & HORA_mon & "' where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'")

                    Catch ex As Exception

                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - apertura - Update" & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

                    End Try

                Else

                    Try

                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_txt(cuenta_m4) & "','" & sql_txt(num_part_m4) & "','1','" & sql_txt(nom_cuenta_m4) & "','" & sql_txt(particion_m4) & "','" & fecha_mon & "','" & HORA_mon & "')")

                    Catch ex As Exception

                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - apertura - Insert into" & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

                    End Try

                End If
                ' Closes only when State is above zero, meaning the recordset was actually opened.
                ' It then drops the reference so the outer Catch sees Nothing and does not close
                ' it again.
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then rs_apertura.Close()
                    rs_apertura = Nothing
                End If

            Catch ex As Exception

                ' A failure in the select is logged with the account context and does not stop the
                ' cierre, horario and later steps.
                Err.Clear()
                If Not rs_apertura Is Nothing Then
                    If rs_apertura.State > 0 Then rs_apertura.Close()
                    rs_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

            End Try

            'Verifica Tabla cierre

            Try

                rs_cierre = New ADODB.Recordset
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' Only an existing cierre row is reset to '0'; unlike apertura, a missing row is
                ' not created.
                If rs_cierre.EOF = False Then

                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'")

                End If
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then rs_cierre.Close()
                    rs_cierre = Nothing
                End If

            Catch ex As Exception

                Err.Clear()
                If Not rs_cierre Is Nothing Then
                    If rs_cierre.State > 0 Then rs_cierre.Close()
                    rs_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - cierre - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

            End Try

            'Verifica Tabla Horario cambia apertura a 1 y cierre a 0.
            Try

                rs_horario = New ADODB.Recordset
                rs_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' horario is updated only when a row exists, setting apertura to 1 and cierre to 0
                ' in one statement; no row is inserted.
                If rs_horario.EOF = False Then

                    dbs.Execute("update horario set apertura = '" & "1" & "', cierre = '" & "0" & "' where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'")

                End If
                If Not rs_horario Is Nothing Then
                    If rs_horario.State > 0 Then rs_horario.Close()
                    rs_horario = Nothing
                End If

            Catch ex As Exception

                Err.Clear()
                If Not rs_horario Is Nothing Then
                    If rs_horario.State > 0 Then rs_horario.Close()
                    rs_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - horario - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

            End Try

            ' Runs after the three flag updates and moves any temporales rows with codes APNR,
            ' RPAP or CINB for this partition into history before deleting them. Errors are caught
            ' inside elim_tmp, and its return value is ignored, so the autotest step always
            ' follows.
            elim_tmp(cuenta_m4, num_part_m4, nom_cuenta_m4, particion_m4, "APNR", "RPAP", "CINB")

            Try

                rs_autotest = New ADODB.Recordset
                ' Unlike the earlier checks, this reads the whole row, because the sincronico
                ' column decides whether the reset happens.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs_autotest.EOF = False Then

                    ' A null sincronico skips the reset. Otherwise the value's text form must be
                    ' exactly "False": a Boolean False or the string False qualifies, but 0 or
                    ' "false" does not.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then

                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then

                            ' temp1 goes back to '0', and hor_ini and fecha are stamped with the
                            ' current local time as HH:mm:ss and dd/MM/yyyy, day before month.
                            dbs.Execute("update autotest set temp1 = '" & "0" & "', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(cuenta_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "'")

                        End If

                    End If

                End If
                If Not rs_autotest Is Nothing Then
                    If rs_autotest.State > 0 Then rs_autotest.Close()
                    rs_autotest = Nothing
                End If

            Catch ex As Exception

                Err.Clear()
                If Not rs_autotest Is Nothing Then
                    If rs_autotest.State > 0 Then rs_autotest.Close()
                    rs_autotest = Nothing
                End If
                ' Unlike the other steps, this log entry carries no account or partition context.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - autotest")

            End Try

        Catch ex As Exception

            ' Closes every recordset still referenced. The inner blocks set theirs to Nothing
            ' after closing, so each is closed at most once.
            Err.Clear()
            If Not rs_apertura Is Nothing Then
                If rs_apertura.State > 0 Then rs_apertura.Close()
                rs_apertura = Nothing
            End If
            If Not rs_cierre Is Nothing Then
                If rs_cierre.State > 0 Then rs_cierre.Close()
                rs_cierre = Nothing
            End If
            If Not rs_horario Is Nothing Then
                If rs_horario.State > 0 Then rs_horario.Close()
                rs_horario = Nothing
            End If
            If Not rs_autotest Is Nothing Then
                If rs_autotest.State > 0 Then rs_autotest.Close()
                rs_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - varios_apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

        End Try

    End Function

    ''' <summary>
    ''' Copies every temporales row for the account and partition whose codigo equals one of up to
    ''' three codes into history. Returns True if at least one row was copied in any pass and no
    ''' pass failed.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m4 As String, ByVal num_part_m4 As String, ByVal particion_m4 As String, ByVal nom_cuenta_m4 As String, ByVal codigo1_m4 As String, ByVal codigo2_m4 As String, ByVal codigo3_m4 As String) As Boolean

        ' flag records whether any row was copied and fallo_tmp_m4 whether any pass failed; the
        ' two combine just before the return.
        Dim flag As Boolean = False
        Dim rs As ADODB.Recordset = Nothing
        Dim fallo_tmp_m4 As Boolean = False

        Try

            Try

                rs = New ADODB.Recordset
                ' The first code is always queried, even when empty, whereas codes two and three
                ' are skipped when empty. The position of each value in the array is what
                ' hist_dat_id receives, so all six array builders in this method must stay in
                ' step.
                rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "' and codigo = '" & sql_txt(codigo1_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While rs.EOF = False

                    ' The two branches differ only in the source label in the eleventh element,
                    ' chosen by the module-level idioma setting; any value other than "English"
                    ' gives the Spanish label.
                    If idioma = "English" Then

                        ' Null columns come through as empty strings because DBNull.ToString
                        ' returns an empty string; the fourteenth element is always Nothing.
                        hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                    Else

                        hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                    End If

                    ' Once set, flag stays True unless a pass fails, which sets it back to False
                    ' before the return, so elim_tmp deletes nothing.
                    flag = True

                    rs.MoveNext()

                Loop
                If Not rs Is Nothing Then
                    If rs.State > 0 Then rs.Close()
                    rs = Nothing
                End If

            Catch ex As Exception

                Err.Clear()
                If Not rs Is Nothing Then
                    If rs.State > 0 Then rs.Close()
                    rs = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                ' A failure here, including one thrown by hist_dat_id partway through the loop,
                ' marks the whole call failed. Rows already written to history therefore stay in
                ' temporales, because elim_tmp then deletes nothing.
                fallo_tmp_m4 = True

            End Try

            ' Empty codes are skipped, so a call with one code runs a single pass;
            ' varios_apertura's call with APNR, RPAP and CINB runs three.
            If codigo2_m4 <> "" Then

                Try

                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "' and codigo = '" & sql_txt(codigo2_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While rs.EOF = False

                        If idioma = "English" Then

                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                        Else

                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                        End If

                        flag = True

                        rs.MoveNext()

                    Loop
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If

                Catch ex As Exception

                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    fallo_tmp_m4 = True

                End Try

            End If

            If codigo3_m4 <> "" Then

                Try

                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m4) & "' and num_part = '" & sql_txt(num_part_m4) & "' and codigo = '" & sql_txt(codigo3_m4) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While rs.EOF = False

                        If idioma = "English" Then

                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                        Else

                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})

                        End If

                        flag = True

                        rs.MoveNext()

                    Loop
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If

                Catch ex As Exception

                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
                    fallo_tmp_m4 = True

                End Try

            End If

        Catch ex As Exception

            ' The outer Catch only logs and does not set fallo_tmp_m4, so flag keeps whatever the
            ' passes had set.
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - - reg_lv1_tmp_id - " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)

        End Try

        ' False means nothing is to be deleted, either because no row matched any of the codes or
        ' because a pass failed.
        If fallo_tmp_m4 Then flag = False
        Return flag

    End Function

    ''' <summary>
    ''' Moves the given codes from temporales into history, then deletes them. Nothing is deleted
    ''' when reg_lv1_tmp_id found no rows or a pass failed.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m4 As String, ByVal num_part_elim_tmp_m4 As String, ByVal nom_cuenta_elim_tmp_m4 As String, ByVal particion_elim_tmp_m4 As String, ByVal codigo1_elim_tmp_m4 As String, ByVal codigo2_elim_tmp_m4 As String, ByVal codigo3_elim_tmp_m4 As String) As Boolean

        Try

            ' The copy into history runs first, and the delete is reached only when every pass
            ' that ran succeeded and at least one row was copied.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m4, num_part_elim_tmp_m4, particion_elim_tmp_m4, nom_cuenta_elim_tmp_m4, codigo1_elim_tmp_m4, codigo2_elim_tmp_m4, codigo3_elim_tmp_m4) = True Then

                ' AND binds tighter than OR in SQL, so this deletes rows matching any of the three
                ' account, partition and code triples. For APNR, RPAP and CINB it removes
                ' (account, partition, APNR) or (account, partition, RPAP) or (account, partition,
                ' CINB).
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m4) & "' and codigo = '" & sql_txt(codigo1_elim_tmp_m4) & "' or cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m4) & "' and codigo = '" & sql_txt(codigo2_elim_tmp_m4) & "' or cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m4) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m4) & "' and codigo = '" & sql_txt(codigo3_elim_tmp_m4) & "'")

            End If

        Catch ex As Exception

            ' A failing delete writes the first code to eventlog_control and the full context to
            ' errors_log. The exception is not rethrown, so the caller carries on.
            Err.Clear()

            eventlog_control.WriteEntry(" Module2.4 - elim_tmp " & codigo1_elim_tmp_m4)

            errors_log(ex.Message, "Servicio Eventos - Module2.4 - - elim_tmp - " & cuenta_mst_elim_tmp_m4 & " - " & nom_cuenta_elim_tmp_m4 & " num_part: " & num_part_elim_tmp_m4 & " codigo: " & codigo1_elim_tmp_m4 & " particion:" & particion_elim_tmp_m4)

        End Try

    End Function

End Module
