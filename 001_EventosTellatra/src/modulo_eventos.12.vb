' Handles an opening event for one account partition by updating the apertura, cierre, horario and
' autotest tables, then moving matching temporales rows into history. varios_apertura runs each
' table step inside its own error handler, so a failed step is logged and the later steps still
' run. It calls elim_tmp, which asks reg_lv1_tmp_id to pass every matching temporales row to
' hist_dat_id and deletes those rows only when that copy reports success. Every SQL statement is
' built by string concatenation on the shared dbs connection, and every string parameter goes
' through sql_txt before it is placed between quotes.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO.Ports
Imports ADODB
Imports System.Net.Sockets
Imports System.Resources

Partial Public Class modulo_eventos
    ''' <summary>
    ''' Marks the partition as open in four tables and clears the pending temporales rows for the
    ''' codes "APNR", "RPAP" and "CINB". The steps run in a fixed order: apertura, cierre, horario,
    ''' the temporales cleanup, then autotest. Each step opens and releases its own recordset, so a
    ''' failed step never leaves a recordset open for the next one.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String) As Boolean
        Dim rs_apert As ADODB.Recordset
        Dim rs_cierre As ADODB.Recordset
        Dim rs_hor As ADODB.Recordset
        Dim rs_auto As ADODB.Recordset
        ' The outer handler only catches what escapes the per-step handlers. It closes any
        ' recordset still referenced and logs with the account details.
        Try
            '-- apertura
            Try
                rs_apert = New ADODB.Recordset
                ' The read-only dynamic cursor is used only to test whether a row exists for this
                ' account and partition. No field of it is read.
                rs_apert.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Works as an upsert. An existing row is updated and a missing row is inserted, so
                ' each account and partition pair keeps a single row here as long as every writer
                ' follows this check-then-write pattern.
                If rs_apert.EOF = False Then
                    Try
                        ' The update changes only the open flag and the timestamp. nom_cuenta and
                        ' particion keep their stored values even when the caller passes different
                        ' ones.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & sql_txt(fecha_mon) & "', hora = '" & sql_txt(hora_mon) & "' where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'")
                    Catch ex As Exception
                        ' Err.Clear resets the legacy VB Err object, so this handled exception
                        ' does not leave it set for later code that checks Err.
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Update" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                Else

                    Try
                        ' A new row stores the account name and partition as well as the open
                        ' flag, fecha_mon and hora_mon.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & sql_txt(cuenta_m2) & "','" & sql_txt(num_part_m2) & "','1','" & sql_txt(nom_cuenta_m2) & "','" & sql_txt(particion_m2) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "')")
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - apertura - Insert into" & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    End Try
                End If
                If rs_apert IsNot Nothing Then
                    ' State is 0 when the recordset is closed, so Close is called only on an open
                    ' recordset. Calling Close on a closed ADO recordset would raise an error
                    ' inside this cleanup.
                    If rs_apert.State > 0 Then
                        rs_apert.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' When Open itself throws, the recordset may never have reached an open state,
                ' which is why the State check is repeated here before closing.
                If rs_apert IsNot Nothing Then
                    If rs_apert.State > 0 Then
                        rs_apert.Close()
                    End If
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                ' The Finally clears the reference on every path, so the outer handler will not
                ' try to close it a second time.
                rs_apert = Nothing
            End Try

            '-- cierre
            Try
                rs_cierre = New ADODB.Recordset
                ' The cierre row is only updated, never inserted. An account with no cierre row
                ' stays without one, and its closed flag is set back to '0' only when the row
                ' exists.
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_cierre.EOF = False Then
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'")
                End If
                If rs_cierre IsNot Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_cierre IsNot Nothing Then
                    If rs_cierre.State > 0 Then
                        rs_cierre.Close()
                    End If
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs_cierre = Nothing
            End Try

            '-- horario
            Try
                rs_hor = New ADODB.Recordset
                ' horario keeps both flags in a single row, so the open flag is set to '1' and the
                ' closed flag to '0' in one statement. As with cierre, a missing row is not
                ' created.
                rs_hor.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_hor.EOF = False Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'")
                End If
                If rs_hor IsNot Nothing Then
                    If rs_hor.State > 0 Then
                        rs_hor.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_hor IsNot Nothing Then
                    If rs_hor.State > 0 Then
                        rs_hor.Close()
                    End If
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            Finally
                rs_hor = Nothing
            End Try

            ' The result of elim_tmp is not read. Its own handler catches its failures, so this
            ' call does not stop the autotest step that follows.
            elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "APNR", "RPAP", "CINB")

            'sincronico 
            Try
                rs_auto = New ADODB.Recordset
                ' The autotest timer is restarted only when a row exists, its sincronico field is
                ' not null, and its text is exactly "False". A Boolean column gives "False"
                ' through ToString, but stored text such as "0" or "false" does not match and
                ' leaves the row unchanged.
                rs_auto.Open("select * from autotest where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_auto.EOF = False Then
                    If IsDBNull(rs_auto.Fields("sincronico").Value) = False Then
                        If rs_auto.Fields("sincronico").Value.ToString = "False" Then
                            ' The time uses the 24-hour HH:mm:ss pattern and the date uses
                            ' day/month/year order. Converting to UTC and back to local time gives
                            ' the local clock value. Resetting temp1 to '0' together with hor_ini
                            ' starts the count again from this moment.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(cuenta_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "'")
                        End If
                    End If
                End If
                If rs_auto IsNot Nothing Then
                    If rs_auto.State > 0 Then
                        rs_auto.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If rs_auto IsNot Nothing Then
                    If rs_auto.State > 0 Then
                        rs_auto.Close()
                    End If
                End If
                ' Unlike the other steps, this log entry does not include the account, partition
                ' or name, so an autotest failure cannot be traced to an account from the log
                ' alone.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - autotest")
            Finally
                rs_auto = Nothing
            End Try

        Catch ex As Exception
            Err.Clear()
            ' Each recordset is closed if open and released, in step order. Only references still
            ' held when the exception escaped are touched.
            If rs_apert IsNot Nothing Then
                If rs_apert.State > 0 Then
                    rs_apert.Close()
                End If
                rs_apert = Nothing
            End If
            If rs_cierre IsNot Nothing Then
                If rs_cierre.State > 0 Then
                    rs_cierre.Close()
                End If
                rs_cierre = Nothing
            End If
            If rs_hor IsNot Nothing Then
                If rs_hor.State > 0 Then
                    rs_hor.Close()
                End If
                rs_hor = Nothing
            End If
            If rs_auto IsNot Nothing Then
                If rs_auto.State > 0 Then
                    rs_auto.Close()
                End If
                rs_auto = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - varios_apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
    End Function
    ''' <summary>
    ''' Copies each temporales row for this account and partition whose codigo matches one of the
    ''' given codes into history. codigo1 is always queried, and codigo2 and codigo3 only when they
    ''' are non-empty. Returns True once any row has been copied, unless a lookup or copy failed.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m2 As String, ByVal num_part_m2 As String, ByVal particion_m2 As String, ByVal nom_cuenta_m2 As String, ByVal codigo1_m2 As String, ByVal codigo2_m2 As String, ByVal codigo3_m2 As String) As Boolean
        Dim rs As ADODB.Recordset
        ' fallo_tmp_m2 records whether any of the three lookups failed. reg_man records whether at
        ' least one row was passed on to hist_dat_id.
        Dim fallo_tmp_m2 As Boolean = False
        Dim reg_man As Boolean = False
        reg_man = False
        Try
            Try
                rs = New ADODB.Recordset
                rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "' and codigo = '" & sql_txt(codigo1_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Every row returned for the code is forwarded, so duplicate temporales rows for
                ' the same code each produce their own history entry.
                Do While rs.EOF = False
                    If idioma = "English" Then
                        ' The array holds 14 elements in a fixed order: cuenta_mst, num_part,
                        ' codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora,
                        ' fecha, the registration label, receptor, linea, and a trailing Nothing.
                        ' Only the label text depends on idioma, and any value other than
                        ' "English" selects the Spanish text.
                        hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    Else
                        hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' reg_man is set per row rather than once per query, so any single copied row
                    ' in any of the three passes makes it True.
                    reg_man = True
                    rs.MoveNext()
                Loop
                If rs IsNot Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                If rs IsNot Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                ' A failure here does not skip the codigo2 and codigo3 passes. Their rows are
                ' still copied to history, but the final result is forced to False, so elim_tmp
                ' will not delete anything.
                fallo_tmp_m2 = True
            Finally
                rs = Nothing
            End Try

            ' An empty code skips its pass entirely. With only codigo1 set, the result depends on
            ' that single query.
            If codigo2_m2 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "' and codigo = '" & sql_txt(codigo2_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_man = True
                        rs.MoveNext()
                    Loop
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                Finally
                    rs = Nothing
                End Try
            End If
            If codigo3_m2 <> "" Then
                Try
                    rs = New ADODB.Recordset
                    rs.Open("select * from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_m2) & "' and num_part = '" & sql_txt(num_part_m2) & "' and codigo = '" & sql_txt(codigo3_m2) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While rs.EOF = False
                        If idioma = "English" Then
                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Automatic Registration System", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        Else
                            hist_dat_id(New String() {rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("codigo").Value.ToString, rs.Fields("tipo").Value.ToString, rs.Fields("prioridad").Value.ToString, rs.Fields("descripcion").Value.ToString, rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, rs.Fields("hora").Value.ToString, rs.Fields("fecha").Value.ToString, "Registro Automático del Sistema", rs.Fields("receptor").Value.ToString, rs.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_man = True
                        rs.MoveNext()
                    Loop
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                    End If
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
                    fallo_tmp_m2 = True
                Finally
                    rs = Nothing
                End Try
            End If
        Catch ex As Exception
            ' This handler is reached only by an exception thrown outside the three per-code
            ' handlers. It does not set fallo_tmp_m2, so reg_man keeps whatever value it had when
            ' the exception occurred.
            Err.Clear()
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - reg_lv1_tmp_id - " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try
        ' A failure overrides success. For example, if codigo1 copies two rows and the codigo2
        ' query fails, reg_man is True before this line and False after it.
        If fallo_tmp_m2 Then reg_man = False
        Return reg_man
    End Function
    ''' <summary>
    ''' The parameter order here is cuenta, num_part, nom_cuenta, particion, but reg_lv1_tmp_id
    ''' expects particion before nom_cuenta. The call below swaps them to match, so any new caller
    ''' must follow the callee's order.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m2 As String, ByVal num_part_elim_tmp_m2 As String, ByVal nom_cuenta_elim_tmp_m2 As String, ByVal particion_elim_tmp_m2 As String, ByVal codigo1_elim_tmp_m2 As String, ByVal codigo2_elim_tmp_m2 As String, ByVal codigo3_elim_tmp_m2 As String) As Boolean
        Try
            ' Rows are deleted only after at least one row has been passed to hist_dat_id. When no
            ' row matches any of the codes, or any lookup fails, nothing is deleted.
            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m2, num_part_elim_tmp_m2, particion_elim_tmp_m2, nom_cuenta_elim_tmp_m2, codigo1_elim_tmp_m2, codigo2_elim_tmp_m2, codigo3_elim_tmp_m2) = True Then
                ' In SQL, AND binds tighter than OR, so this condition is three groups:
                ' cuenta_mst, num_part and codigo1; or the same account with codigo2; or the same
                ' account with codigo3. Rows of other accounts are never matched. The delete runs
                ' as a separate statement after the copy, not as one transaction with it.
                dbs.Execute("delete from temporales where cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m2) & "' and codigo = '" & sql_txt(codigo1_elim_tmp_m2) & "' or cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m2) & "' and codigo = '" & sql_txt(codigo2_elim_tmp_m2) & "' or cuenta_mst = '" & sql_txt(cuenta_mst_elim_tmp_m2) & "' and num_part = '" & sql_txt(num_part_elim_tmp_m2) & "' and codigo = '" & sql_txt(codigo3_elim_tmp_m2) & "'")
            End If
        Catch ex As Exception
            Err.Clear()
            ' The Windows event log gets only the first code. The detailed account information
            ' goes to errors_log.
            eventlog_control.WriteEntry(" Module2.2 - elim_tmp " & codigo1_elim_tmp_m2)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - - elim_tmp - " & cuenta_mst_elim_tmp_m2 & " - " & nom_cuenta_elim_tmp_m2 & " num_part: " & num_part_elim_tmp_m2 & " codigo: " & codigo1_elim_tmp_m2 & " particion:" & particion_elim_tmp_m2)
        End Try
    End Function
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a single-quoted SQL literal without
    ''' ending it. For example, it's becomes it''s, which the database reads back as it's.
    ''' </summary>
    Private Shared Function sql_txt(ByVal valor As String) As String
        ' Nothing is returned unchanged rather than converted. When concatenated with & into the
        ' query text, it contributes no characters.
        If valor Is Nothing Then
            Return valor
        End If
        Return valor.Replace("'", "''")
    End Function
End Class
