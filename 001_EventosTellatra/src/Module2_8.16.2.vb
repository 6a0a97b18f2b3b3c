' Records a closing event for one account partition by updating several tables in a fixed order.
' First it upserts a row in cierre, marked closed and stamped with the shared fecha_mon and
' hora_mon values. Then it clears the apertura flag, sets horario to closed, hands off to elim_tmp
' with the event codes, and restarts the autotest timer for non-synchronous rows. Each table step
' has its own Try, so a failure is logged through errors_log and the later steps still run. Every
' query goes through the shared connection dbs, which must be open before the call.
Partial Module Module2_8

    ''' <summary>
    ''' The SQL-escaped copies feed the queries, while the raw arguments go to elim_tmp and into
    ''' every log message. The function returns True once all steps have been attempted, even if
    ''' some of them failed and were logged. It returns the Boolean default False only when the
    ''' outer Catch is reached.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m8 As String, ByVal num_part_m8 As String, ByVal nom_cuenta_m8 As String, ByVal particion_m8 As String) As Boolean
        Dim rs_con23 As ADODB.Recordset
        Dim rs_con24 As ADODB.Recordset
        Dim rs_con25 As ADODB.Recordset
        Dim rs_elim_tmp As ADODB.Recordset
        Dim ssql As String
        Try
            ' Doubling single quotes keeps a value inside its SQL string literal, so a'b becomes
            ' a''b in the query text.
            Dim cuenta_sql As String = Replace(cuenta_m8, "'", "''")
            Dim num_part_sql As String = Replace(num_part_m8, "'", "''")
            Dim nom_cuenta_sql As String = Replace(nom_cuenta_m8, "'", "''")
            Dim particion_sql As String = Replace(particion_m8, "'", "''")

            'CIERRE
            Try
                rs_con23 = New ADODB.Recordset
                ssql = "select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                rs_con23.Open(ssql, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' When EOF is False, a row already exists for this cuenta_mst/num_part pair and is
                ' updated in place. Otherwise a new row is inserted. Only the insert writes
                ' nom_cuenta and particion, so an existing row keeps its stored name and
                ' partition.
                If rs_con23.EOF = False Then
                    ssql = "update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                    dbs.Execute(ssql)
                Else
                    ssql = "insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')"
                    dbs.Execute(ssql)
                End If
                ' State > 0 means the recordset is still open, so it is closed before the
                ' reference is dropped. The same check is repeated in the Catch because the error
                ' may occur before or after Open.
                If Not rs_con23 Is Nothing Then
                    If rs_con23.State > 0 Then rs_con23.Close()
                    rs_con23 = Nothing
                End If
            Catch ex As Exception
                ' Clearing the legacy Err object after an exception keeps stale error state from
                ' leaking into later code. After logging, execution continues with the apertura
                ' step.
                Err.Clear()
                If Not rs_con23 Is Nothing Then
                    If rs_con23.State > 0 Then rs_con23.Close()
                    rs_con23 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - cierre - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try

            ' APERTURA
            Try
                rs_con24 = New ADODB.Recordset
                ssql = "select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                rs_con24.Open(ssql, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_con24.EOF = False Then
                    ' Apertura is only updated, never inserted, so an account with no apertura row
                    ' gets no row from this method.
                    ssql = "update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                    dbs.Execute(ssql)
                End If
                If Not rs_con24 Is Nothing Then
                    If rs_con24.State > 0 Then rs_con24.Close()
                    rs_con24 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_con24 Is Nothing Then
                    If rs_con24.State > 0 Then rs_con24.Close()
                    rs_con24 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try

            'HORARIO
            Try
                rs_con25 = New ADODB.Recordset
                ssql = "select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                rs_con25.Open(ssql, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_con25.EOF = False Then
                    ' Both flags are set in one statement, so horario never shows a partial state
                    ' between the open and closed flags.
                    ssql = "update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                    dbs.Execute(ssql)
                End If
                If Not rs_con25 Is Nothing Then
                    If rs_con25.State > 0 Then rs_con25.Close()
                    rs_con25 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_con25 Is Nothing Then
                    If rs_con25.State > 0 Then rs_con25.Close()
                    rs_con25 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - horario - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try

            'TMP
            elim_tmp(cuenta_m8, num_part_m8, nom_cuenta_m8, particion_m8, "CINR", "RPCI", "")

            'Autotest
            Try
                rs_elim_tmp = New ADODB.Recordset
                ssql = "select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                rs_elim_tmp.Open(ssql, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The autotest row must exist and sincronico must be non-null. Otherwise the step
                ' is skipped without logging.
                If rs_elim_tmp.EOF = False AndAlso Not IsDBNull(rs_elim_tmp.Fields.Item("sincronico").Value) Then
                    ' This is a string comparison, so only a value whose ToString is exactly
                    ' "False" triggers the reset.
                    If rs_elim_tmp.Fields.Item("sincronico").Value.ToString = "False" Then
                        ' The time comes from the machine clock rather than from
                        ' fecha_mon/hora_mon. The date is written as dd/MM/yyyy and the time as
                        ' HH:mm:ss, for example 14:05:09.
                        ssql = "update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'"
                        dbs.Execute(ssql)
                    End If
                End If
                If Not rs_elim_tmp Is Nothing Then
                    If rs_elim_tmp.State > 0 Then rs_elim_tmp.Close()
                    rs_elim_tmp = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_elim_tmp Is Nothing Then
                    If rs_elim_tmp.State > 0 Then rs_elim_tmp.Close()
                    rs_elim_tmp = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - autotest - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try
            ' Failures inside the four guarded steps never change this result.
            Return True
        Catch ex As Exception
            ' This Catch is reached only by errors outside the inner Try blocks, such as in the
            ' elim_tmp call. It closes whichever recordsets are still open and logs without a step
            ' label.
            Err.Clear()
            If Not rs_con24 Is Nothing Then
                If rs_con24.State > 0 Then rs_con24.Close()
                rs_con24 = Nothing
            End If
            If Not rs_con23 Is Nothing Then
                If rs_con23.State > 0 Then rs_con23.Close()
                rs_con23 = Nothing
            End If
            If Not rs_con25 Is Nothing Then
                If rs_con25.State > 0 Then rs_con25.Close()
                rs_con25 = Nothing
            End If
            If Not rs_elim_tmp Is Nothing Then
                If rs_elim_tmp.State > 0 Then rs_elim_tmp.Close()
                rs_elim_tmp = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre -  " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
        End Try
    End Function

End Module
