Imports ADODB


Partial Module Module2_8

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal; for example
    ''' O'Brien becomes O''Brien. Every string concatenated into the queries below passes through
    ''' it.
    ''' </summary>
    Private Function esc_sql_m8(valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Marks one account partition as closed by working through cierre, apertura, horario, the
    ''' temporary records removed by elim_tmp, and then autotest, in that order. Each table step has
    ''' its own Try, so a failure in one is logged with that step's name and the later steps still
    ''' run. Every row is matched on the pair cuenta_mst and num_part.
    ''' </summary>
    Private Function varios_cierre(cuenta_m8 As String, num_part_m8 As String, nom_cuenta_m8 As String, particion_m8 As String) As Boolean
        ' These are declared outside the Try blocks so the outer handler can still close whichever
        ' one is left open.
        Dim rec_cierre_m8 As Recordset = Nothing
        Dim rec_apertura_m8 As Recordset = Nothing
        Dim rec_horario_m8 As Recordset = Nothing
        Dim rec_autot_m8 As Recordset = Nothing

        Try
            'actualiza estado aperturado/cerrado
            Try
                rec_cierre_m8 = New ADODB.Recordset
                ' This recordset only tests whether a row exists for the pair; the write itself
                ' goes through dbs.Execute.
                rec_cierre_m8.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rec_cierre_m8.EOF = False Then
                    ' An existing row keeps its stored nom_cuenta and particion; only the flag and
                    ' the shared fecha_mon and hora_mon values are overwritten.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & esc_sql_m8(fecha_mon) & "', hora = '" & esc_sql_m8(hora_mon) & "' where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'")
                Else
                    ' When no row exists, one is created that carries the account name and
                    ' partition along with the closing flag and timestamp.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & esc_sql_m8(cuenta_m8) & "','" & esc_sql_m8(num_part_m8) & "','1','" & esc_sql_m8(nom_cuenta_m8) & "','" & esc_sql_m8(particion_m8) & "','" & esc_sql_m8(fecha_mon) & "','" & esc_sql_m8(hora_mon) & "')")
                End If
                ' Close is called only when State is above zero, which avoids closing a recordset
                ' that never opened.
                If Not (rec_cierre_m8 Is Nothing) Then
                    If rec_cierre_m8.State > 0 Then rec_cierre_m8.Close()
                    rec_cierre_m8 = Nothing
                End If
            Catch ex As Exception
                ' Clears the legacy Err object so a stale error does not reach later code that
                ' checks it.
                Err.Clear()
                If Not (rec_cierre_m8 Is Nothing) Then
                    If rec_cierre_m8.State > 0 Then rec_cierre_m8.Close()
                    rec_cierre_m8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - cierre - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try
            Try
                rec_apertura_m8 = New ADODB.Recordset
                rec_apertura_m8.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' Unlike cierre, a missing apertura row stays missing; the flag is reset only
                ' where a row already exists.
                If rec_apertura_m8.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'")
                End If
                If Not (rec_apertura_m8 Is Nothing) Then
                    If rec_apertura_m8.State > 0 Then rec_apertura_m8.Close()
                    rec_apertura_m8 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not (rec_apertura_m8 Is Nothing) Then
                    If rec_apertura_m8.State > 0 Then rec_apertura_m8.Close()
                    rec_apertura_m8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - apertura - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try
            Try
                rec_horario_m8 = New ADODB.Recordset
                rec_horario_m8.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rec_horario_m8.EOF = False Then
                    ' Both flags on the schedule row change together, apertura to '0' and cierre
                    ' to '1'; nothing is inserted when no row exists.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'")
                End If
                If Not (rec_horario_m8 Is Nothing) Then
                    If rec_horario_m8.State > 0 Then rec_horario_m8.Close()
                    rec_horario_m8 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not (rec_horario_m8 Is Nothing) Then
                    If rec_horario_m8.State > 0 Then rec_horario_m8.Close()
                    rec_horario_m8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - horario - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try
            ' This call sits outside any inner Try, so an exception here skips the autotest step
            ' and goes to the outer handler.
            elim_tmp(cuenta_m8, num_part_m8, nom_cuenta_m8, particion_m8, "CINR", "RPCI", "")
            Try
                rec_autot_m8 = New ADODB.Recordset
                rec_autot_m8.Open("select * from autotest where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rec_autot_m8.EOF = False Then
                    ' A null sincronico leaves the timer untouched.
                    If IsDBNull(rec_autot_m8.Fields("sincronico").Value) = False Then
                        ' The field is compared as text, so the timer restarts only when its
                        ' string form is exactly "False"; synchronous accounts keep their running
                        ' schedule.
                        If rec_autot_m8.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the self-test by zeroing temp1 and stamping hor_ini and
                            ' fecha from the machine clock rather than from fecha_mon and
                            ' hora_mon; at 2:05:09 PM, hor_ini becomes 14:05:09. The round trip
                            ' from universal to local time yields local time.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & esc_sql_m8(cuenta_m8) & "' and num_part = '" & esc_sql_m8(num_part_m8) & "'")
                        End If
                    End If
                End If
                If Not (rec_autot_m8 Is Nothing) Then
                    If rec_autot_m8.State > 0 Then rec_autot_m8.Close()
                    rec_autot_m8 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not (rec_autot_m8 Is Nothing) Then
                    If rec_autot_m8.State > 0 Then rec_autot_m8.Close()
                    rec_autot_m8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre - autotest - " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
            End Try
            Return True
        Catch ex As Exception
            ' This handler is reached only for errors the inner handlers did not catch, such as
            ' one from elim_tmp; it closes any recordset still held and logs the error without a
            ' step name.
            Err.Clear()
            If Not (rec_apertura_m8 Is Nothing) Then
                If rec_apertura_m8.State > 0 Then rec_apertura_m8.Close()
                rec_apertura_m8 = Nothing
            End If
            If Not (rec_cierre_m8 Is Nothing) Then
                If rec_cierre_m8.State > 0 Then rec_cierre_m8.Close()
                rec_cierre_m8 = Nothing
            End If
            If Not (rec_horario_m8 Is Nothing) Then
                If rec_horario_m8.State > 0 Then rec_horario_m8.Close()
                rec_horario_m8 = Nothing
            End If
            If Not (rec_autot_m8 Is Nothing) Then
                If rec_autot_m8.State > 0 Then rec_autot_m8.Close()
                rec_autot_m8 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 -  varios_cierre -  " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " particion:" & particion_m8)
        End Try
    End Function

End Module
