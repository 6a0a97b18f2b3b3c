' Records a closing event for one account and partition in the shared ADO connection dbs. Each
' table (cierre, apertura, horario, autotest) is handled in its own Try block, so a failure in one
' is logged through errors_log and the next table is still handled. Recordsets are opened only to
' test whether a matching row exists; the actual writes go through dbs.Execute as literal SQL
' built with texto_sql.
Imports System.Data.OleDb
Imports ADODB
Imports System.Data.Odbc
Imports System.Data.SqlClient
Partial Module Module2

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal; for example a'b
    ''' becomes a''b.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Returns True once the four table steps and elim_tmp have run, even if some table steps
    ''' failed and were only logged. It returns the Boolean default False when the outer handler is
    ''' reached, which happens only when something outside the inner Try blocks throws.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m0 As String, ByVal num_part_m0 As String, ByVal nom_cuenta_m0 As String, ByVal particion_m0 As String) As Boolean
        Dim rs_cierre As Recordset
        Dim rs_apertura As Recordset
        Dim rs_horario As Recordset
        Dim rs_autotest As Recordset
        Try

            Try
                rs_cierre = New Recordset

                ' The select only checks for an existing row; whichever way it goes, the row ends
                ' with cierre = '1' and the module-level fecha_mon and hora_mon values.
                rs_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                If Not rs_cierre.EOF Then
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & texto_sql(fecha_mon) & "', hora = '" & texto_sql(hora_mon) & "' where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'")
                Else
                    ' nom_cuenta and particion are written only when the row is created; an
                    ' existing row keeps its stored values for those columns.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & texto_sql(cuenta_m0) & "','" & texto_sql(num_part_m0) & "','1','" & texto_sql(nom_cuenta_m0) & "','" & texto_sql(particion_m0) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "')")
                End If
                If rs_cierre IsNot Nothing Then
                    ' A State above zero means the recordset is still open, so it is closed before
                    ' the reference is dropped; a closed or never-opened recordset is just
                    ' released.
                    If (rs_cierre.State > 0) Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
            Catch exc_1 As Exception
                ' Clearing Err and releasing the recordset here keeps a failed cierre step from
                ' blocking the apertura, horario and autotest steps below.
                Err.Clear()
                If rs_cierre IsNot Nothing Then
                    If (rs_cierre.State > 0) Then
                        rs_cierre.Close()
                    End If
                    rs_cierre = Nothing
                End If
                errors_log(exc_1.Message, "Servicio Eventos - Module2.0 -  varios_cierre - cierre - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try
            Try
                rs_apertura = New Recordset

                rs_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' Unlike cierre, no row is created when none exists; only an existing apertura row
                ' is reset to '0'.
                If Not rs_apertura.EOF Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'")
                End If
                If rs_apertura IsNot Nothing Then
                    If (rs_apertura.State > 0) Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
            Catch exc_1 As Exception
                Err.Clear()
                If rs_apertura IsNot Nothing Then
                    If (rs_apertura.State > 0) Then
                        rs_apertura.Close()
                    End If
                    rs_apertura = Nothing
                End If
                errors_log(exc_1.Message, "Servicio Eventos - Module2.0 -  varios_cierre - apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try
            Try
                rs_horario = New Recordset

                rs_horario.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' An existing horario row gets both flags flipped in one statement; when no row
                ' exists, nothing is inserted.
                If Not rs_horario.EOF Then
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'")
                End If
                If rs_horario IsNot Nothing Then
                    If (rs_horario.State > 0) Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
            Catch exc_1 As Exception
                Err.Clear()
                If rs_horario IsNot Nothing Then
                    If (rs_horario.State > 0) Then
                        rs_horario.Close()
                    End If
                    rs_horario = Nothing
                End If
                errors_log(exc_1.Message, "Servicio Eventos - Module2.0 -  varios_cierre - horario - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try
            ' Runs outside any inner Try, so an exception from this call skips the autotest step
            ' and lands in the outer handler, making the function return False.
            elim_tmp(cuenta_m0, num_part_m0, nom_cuenta_m0, particion_m0, "CINR", "RPCI", "")
            Try
                rs_autotest = New Recordset

                rs_autotest.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                If Not rs_autotest.EOF Then
                    ' A null sincronico value leaves the autotest row untouched.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then
                        ' The match against "False" is an exact, case-sensitive string comparison
                        ' of the field's text form.
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Both values are taken from the current clock as local time, with
                            ' hor_ini in 24-hour HH:mm:ss (for example 14:05:09) and fecha as
                            ' day/month/year with two-digit day and month. Two separate Now calls
                            ' are made, so the values can straddle a second or midnight boundary.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_m0) & "' and num_part = '" & texto_sql(num_part_m0) & "'")
                        End If
                    End If
                End If
                If rs_autotest IsNot Nothing Then
                    If (rs_autotest.State > 0) Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
            Catch exc_1 As Exception
                Err.Clear()
                If rs_autotest IsNot Nothing Then
                    If (rs_autotest.State > 0) Then
                        rs_autotest.Close()
                    End If
                    rs_autotest = Nothing
                End If
                errors_log(exc_1.Message, "Servicio Eventos - Module2.0 -  varios_cierre - autotest - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try
            Return True


        Catch exc As Exception
            ' Any recordset still held when an unexpected error escapes is closed and released
            ' here; the inner blocks normally leave each one as Nothing already.
            Err.Clear()
            If rs_apertura IsNot Nothing Then
                If (rs_apertura.State > 0) Then
                    rs_apertura.Close()
                End If
                rs_apertura = Nothing
            End If
            If rs_cierre IsNot Nothing Then
                If (rs_cierre.State > 0) Then
                    rs_cierre.Close()
                End If
                rs_cierre = Nothing
            End If
            If rs_horario IsNot Nothing Then
                If (rs_horario.State > 0) Then
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If
            If rs_autotest IsNot Nothing Then
                If (rs_autotest.State > 0) Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            ' The log context omits the table name, which tells these errors apart from those
            ' logged by the inner per-table handlers.
            errors_log(exc.Message, "Servicio Eventos - Module2.0 -  varios_cierre -  " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try

    End Function
End Module
