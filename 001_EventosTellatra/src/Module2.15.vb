Imports System.ServiceProcess
Imports ADODB

Partial Module Module2

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL string literal; for
    ''' example, O'Brien becomes O''Brien.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Builds a command on the shared connection dbs. Its positional ? placeholders are bound in
    ''' order to the given values, each sent as an input Unicode string parameter, so the number of
    ''' values must match the number of placeholders.
    ''' </summary>
    Private Function sql_cmd(ByVal texto As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = texto
        For Each valor As Object In valores
            ' Nothing becomes an empty string and every other value goes through CStr, so numbers
            ' and dates reach the database as text in the current culture's format.
            Dim s As String = If(valor Is Nothing, "", CStr(valor))
            ' The declared size follows the text length but never drops below 1, so an empty value
            ' still gets a positive size.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(s.Length, 1), s))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a fixed sequence of steps for one account partition: a closing upsert, then clearing
    ''' the opening flag, then the schedule update, then temporary-event removal, then the self-test
    ''' restart. Each database step has its own Try, so a failure there is logged and the later
    ''' steps still run.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m0 As String, ByVal num_part_m0 As String, ByVal nom_cuenta_m0 As String, ByVal particion_m0 As String) As Boolean

        Dim adoRecordset0 As ADODB.Recordset

        Dim adoRecordset_ape As ADODB.Recordset
        Dim adoRecordset_cie As ADODB.Recordset
        Dim adoRecordset_auto As ADODB.Recordset


        Try

            Try
                adoRecordset0 = New ADODB.Recordset
                ' The recordset takes its connection from the command and is used here only to
                ' test whether a matching row exists.
                adoRecordset0.Open(sql_cmd("select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0), System.Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' This is an upsert keyed on cuenta_mst and num_part. An existing row is marked
                ' closed and stamped with fecha_mon and hora_mon; otherwise a new row also stores
                ' the account name and partition.
                If Not adoRecordset0.EOF Then
                    sql_cmd("update cierre set cierre = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta_m0, num_part_m0).Execute()

                Else
                    sql_cmd("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta_m0, num_part_m0, nom_cuenta_m0, particion_m0, fecha_mon, hora_mon).Execute()
                End If
                ' The recordset is closed only when State is non-zero (open), because closing an
                ' already closed recordset raises an error.
                If Not adoRecordset0 Is Nothing Then If adoRecordset0.State > 0 Then adoRecordset0.Close()
                adoRecordset0 = Nothing

            Catch ex As Exception
                Err.Clear()
                If Not adoRecordset0 Is Nothing Then If adoRecordset0.State > 0 Then adoRecordset0.Close()
                adoRecordset0 = Nothing
                ' The log context names the step ("cierre") plus the account, name, partition
                ' number and partition, so each failure can be traced to its step.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  varios_cierre - cierre - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            Try
                adoRecordset_ape = New ADODB.Recordset
                adoRecordset_ape.Open(sql_cmd("select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0), System.Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The opening flag is cleared only when a row already exists; no apertura row is
                ' created here.
                If Not adoRecordset_ape.EOF Then
                    sql_cmd("update apertura set apertura = '0' where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0).Execute()
                End If
                If Not adoRecordset_ape Is Nothing Then If adoRecordset_ape.State > 0 Then adoRecordset_ape.Close()
                adoRecordset_ape = Nothing
            Catch ex As Exception
                Err.Clear()
                If Not adoRecordset_ape Is Nothing Then If adoRecordset_ape.State > 0 Then adoRecordset_ape.Close()
                adoRecordset_ape = Nothing
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  varios_cierre - apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            Try
                adoRecordset_cie = New ADODB.Recordset
                adoRecordset_cie.Open(sql_cmd("select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0), System.Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' When a schedule row exists, it is set to closed and not open in a single update.
                If Not adoRecordset_cie.EOF Then
                    sql_cmd("update horario set apertura = '0', cierre = '1' where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0).Execute()
                End If
                If Not adoRecordset_cie Is Nothing Then If adoRecordset_cie.State > 0 Then adoRecordset_cie.Close()
                adoRecordset_cie = Nothing
            Catch ex As Exception
                Err.Clear()
                If Not adoRecordset_cie Is Nothing Then If adoRecordset_cie.State > 0 Then adoRecordset_cie.Close()
                adoRecordset_cie = Nothing
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  varios_cierre - horario - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            ' This call sits outside every inner Try, so an exception from it skips the autotest
            ' step and lands in the outer Catch.
            elim_tmp(cuenta_m0, num_part_m0, nom_cuenta_m0, particion_m0, "CINR", "RPCI", "")

            Try
                adoRecordset_auto = New ADODB.Recordset
                adoRecordset_auto.Open(sql_cmd("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_m0, num_part_m0), System.Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not adoRecordset_auto.EOF Then

                    ' Only a non-null sincronico whose text form is exactly "False" gets its timer
                    ' restarted. A true or null value, or a missing row, leaves autotest
                    ' untouched.
                    If Not IsDBNull(adoRecordset_auto.Fields("sincronico").Value) Then
                        ' The comparison is case-sensitive on the text, so a stored "false" would
                        ' not match.
                        If adoRecordset_auto.Fields("sincronico").Value.ToString = "False" Then

                            ' Resets temp1 to '0' and stamps the current local time and date as
                            ' text. For example, 14 h 5 min 9 s becomes "14:05:09", and the date
                            ' is written day first as dd/MM/yyyy.
                            sql_cmd("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_m0, num_part_m0).Execute()
                        End If
                    End If

                End If
                If Not adoRecordset_auto Is Nothing Then If adoRecordset_auto.State > 0 Then adoRecordset_auto.Close()
                adoRecordset_auto = Nothing
            Catch ex As Exception
                Err.Clear()
                If Not adoRecordset_auto Is Nothing Then If adoRecordset_auto.State > 0 Then adoRecordset_auto.Close()
                adoRecordset_auto = Nothing
                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  varios_cierre - autotest - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try
            Return True

        Catch ex As Exception
            ' The outer Catch closes whichever recordsets are still open; each is checked
            ' separately, so the order does not matter. The log line carries no step name, which
            ' sets it apart from the inner logs.
            Err.Clear()
            If Not adoRecordset_ape Is Nothing Then If adoRecordset_ape.State > 0 Then adoRecordset_ape.Close()
            adoRecordset_ape = Nothing
            If Not adoRecordset0 Is Nothing Then If adoRecordset0.State > 0 Then adoRecordset0.Close()
            adoRecordset0 = Nothing
            If Not adoRecordset_cie Is Nothing Then If adoRecordset_cie.State > 0 Then adoRecordset_cie.Close()
            adoRecordset_cie = Nothing
            If Not adoRecordset_auto Is Nothing Then If adoRecordset_auto.State > 0 Then adoRecordset_auto.Close()
            adoRecordset_auto = Nothing
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  varios_cierre -  " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try

    End Function

End Module
