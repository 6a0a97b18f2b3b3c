Partial Module Module2_2

    ''' <summary>
    ''' Handles a closing for one account partition as a series of steps, each in its own Try, so a
    ''' failure in one step is logged and the remaining steps still run. The outer Catch only
    ''' receives exceptions raised outside those inner blocks, such as one from elim_tmp.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String) As Boolean
        Dim t_cierre As ADODB.Recordset = Nothing
        Dim t_apertura As ADODB.Recordset = Nothing
        Dim h_apertura As ADODB.Recordset = Nothing
        Dim t_sincro As ADODB.Recordset = Nothing
        ' Every single quote in each input is doubled, so a name like O'Brien becomes O''Brien and
        ' stays inside its quoted SQL literal. The raw values are still passed to elim_tmp and
        ' used in log messages.
        Dim cuenta_sql As String = Replace(cuenta_m2, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m2, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m2, "'", "''")
        Dim particion_sql As String = Replace(particion_m2, "'", "''")
        Try

            Try  ' T_Cierre
                t_cierre = New ADODB.Recordset
                ' This read-only recordset only tests whether a row exists for the account and
                ' partition pair. All writes go through dbs.Execute.
                t_cierre.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not t_cierre.EOF Then
                    ' fecha_mon and hora_mon are module-level state rather than parameters, so
                    ' they must already hold the event's date and time when this runs. An existing
                    ' row is overwritten, which keeps one closing row per account and partition.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & Replace(fecha_mon, "'", "''") & "', hora = '" & Replace(hora_mon, "'", "''") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    ' The account name and partition text are written only on this first insert.
                    ' Later closings update only the flag, date and time, so these columns keep
                    ' their first values.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & Replace(fecha_mon, "'", "''") & "','" & Replace(hora_mon, "'", "''") & "')")
                End If
                ' State > 0 skips Close on a recordset that never opened, for example when Open
                ' itself threw.
                If Not t_cierre Is Nothing Then
                    If t_cierre.State > 0 Then t_cierre.Close()
                    t_cierre = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy VB error object so no stale error remains. The
                ' exception is then logged with the account context, and processing moves on to
                ' the next step.
                Err.Clear()
                If Not t_cierre Is Nothing Then
                    If t_cierre.State > 0 Then t_cierre.Close()
                    t_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - cierre - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            Try 'T_apertura
                t_apertura = New ADODB.Recordset
                t_apertura.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not t_apertura.EOF Then
                    ' Unlike the closing table, no row is created here when none exists; only an
                    ' existing opening flag is reset to '0'.
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not t_apertura Is Nothing Then
                    If t_apertura.State > 0 Then t_apertura.Close()
                    t_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not t_apertura Is Nothing Then
                    If t_apertura.State > 0 Then t_apertura.Close()
                    t_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - apertura - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            Try 'H_apertura
                h_apertura = New ADODB.Recordset
                h_apertura.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not h_apertura.EOF Then
                    ' Both flags change in one statement, so a schedule row never shows open and
                    ' closed at once after this step.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not h_apertura Is Nothing Then
                    If h_apertura.State > 0 Then h_apertura.Close()
                    h_apertura = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not h_apertura Is Nothing Then
                    If h_apertura.State > 0 Then h_apertura.Close()
                    h_apertura = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - horario - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try

            ' This call sits outside any inner Try, so an exception here skips the autotest step
            ' and is handled by the outer Catch.
            elim_tmp(cuenta_m2, num_part_m2, nom_cuenta_m2, particion_m2, "CINR", "RPCI", "")

            Try  '_______  cancelamos sicronismo de los autotest
                t_sincro = New ADODB.Recordset
                t_sincro.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Only the first matching autotest row is inspected. A null sincronico value
                ' leaves the self-test timing untouched.
                If (Not t_sincro.EOF AndAlso Not IsDBNull(t_sincro.Fields("sincronico").Value)) Then
                    ' The test compares the field's string form, so a Boolean False matches as
                    ' "False". A field that returns 0 or other text would not match, and the row
                    ' would stay unchanged.
                    If (t_sincro.Fields("sincronico").Value).ToString = "False" Then
                        ' Clearing temp1 and restamping hor_ini and fecha restarts the self-test
                        ' interval from this closing. A closing at 14:07:09 stores hor_ini
                        ' '14:07:09' and fecha as day/month/four-digit year. The update applies to
                        ' every row for the pair, not just the one inspected.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                    End If
                End If
                If Not t_sincro Is Nothing Then
                    If t_sincro.State > 0 Then t_sincro.Close()
                    t_sincro = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not t_sincro Is Nothing Then
                    If t_sincro.State > 0 Then t_sincro.Close()
                    t_sincro = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre - autotest - " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
            End Try
            Return True

        Catch ex As Exception
            Err.Clear()
            ' Releases any recordset still open when an exception escapes the inner blocks.
            If Not t_apertura Is Nothing Then
                If t_apertura.State > 0 Then t_apertura.Close()
                t_apertura = Nothing
            End If
            If Not t_cierre Is Nothing Then
                If t_cierre.State > 0 Then t_cierre.Close()
                t_cierre = Nothing
            End If
            If Not h_apertura Is Nothing Then
                If h_apertura.State > 0 Then h_apertura.Close()
                h_apertura = Nothing
            End If
            If Not t_sincro Is Nothing Then
                If t_sincro.State > 0 Then t_sincro.Close()
                t_sincro = Nothing
            End If
            ' This log tag carries no step name, which separates outer failures from the four
            ' per-step tags.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 -  varios_cierre -  " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " particion:" & particion_m2)
        End Try

    End Function

End Module
