Module Module2_7

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal; for example a'b
    ''' becomes a''b. Every caller-supplied value in the statements below goes through it, while
    ''' fecha_mon and hora_mon are inserted as they stand.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Records a closing for one account partition in four steps on the shared dbs connection: mark
    ''' cierre, clear apertura, flip the horario flags, then reset autotest, with elim_tmp called
    ''' before the last step. Each step has its own Try, so a failure is logged and the next step
    ''' still runs.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m7 As String, ByVal num_part_m7 As String, ByVal nom_cuenta_m7 As String, ByVal particion_m7 As String) As Boolean

        Dim RCierre_m7 As ADODB.Recordset ' para buscar
        Dim rs1 As ADODB.Recordset ' para buscar
        Dim rs2 As ADODB.Recordset ' para buscar
        Dim rs3 As ADODB.Recordset

        Try
            Try
                RCierre_m7 = New ADODB.Recordset
                ' Opens a dynamic, read-only cursor. The recordset only tests whether a row exists,
                ' and every write goes through dbs.Execute.
                RCierre_m7.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If RCierre_m7.EOF <> True Then
                    ' When a row exists, cierre is set to '1' and stamped with fecha_mon and
                    ' hora_mon, so the row always carries the latest closing time.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'")
                Else
                    ' When there is no row yet, one is created with the name and partition text.
                    ' The update path never touches these columns, so they keep whatever this
                    ' first insert stored.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & sql_txt(cuenta_m7) & "','" & sql_txt(num_part_m7) & "','1','" & sql_txt(nom_cuenta_m7) & "','" & sql_txt(particion_m7) & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' Closes the recordset only when State is non-zero, meaning it is open. The same
                ' close-and-release pattern follows every query and every Catch.
                If Not RCierre_m7 Is Nothing Then
                    If RCierre_m7.State > 0 Then
                        RCierre_m7.Close()
                    End If
                    RCierre_m7 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not RCierre_m7 Is Nothing Then
                    If RCierre_m7.State > 0 Then
                        RCierre_m7.Close()
                    End If
                    RCierre_m7 = Nothing
                End If
                ' The log context names the failing step (cierre, apertura, horario or autotest)
                ' along with the account and partition identifiers.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - cierre - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try
            Try
                rs1 = New ADODB.Recordset
                rs1.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Unlike cierre, apertura is only updated here; when no row exists, nothing is
                ' inserted.
                If rs1.EOF <> True Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'")
                End If
                If Not rs1 Is Nothing Then
                    If rs1.State > 0 Then
                        rs1.Close()
                    End If
                    rs1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs1 Is Nothing Then
                    If rs1.State > 0 Then
                        rs1.Close()
                    End If
                    rs1 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try
            Try
                rs2 = New ADODB.Recordset
                rs2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs2.EOF <> True Then
                    ' Both flags change in one statement, so horario shows the partition as closed
                    ' and not open. As with apertura, no row is created if one is missing.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'")
                End If
                If Not rs2 Is Nothing Then
                    If rs2.State > 0 Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs2 Is Nothing Then
                    If rs2.State > 0 Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - horario - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            ' Runs outside any inner Try, with the codes "CINR" and "RPCI" and an empty last
            ' argument. An exception from it skips the autotest step and goes to the outer Catch.
            elim_tmp(cuenta_m7, num_part_m7, nom_cuenta_m7, particion_m7, "CINR", "RPCI", "")

            Try
                rs3 = New ADODB.Recordset
                rs3.Open("select * from autotest where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs3.EOF <> True Then
                    ' A null sincronico leaves the autotest row untouched.
                    If Not IsDBNull(rs3.Fields("sincronico").Value) Then
                        ' Compares the field's string form, so a Boolean false column yields
                        ' "False" and triggers the reset, while "True" or any other text does not.
                        If rs3.Fields("sincronico").Value.ToString = "False" Then
                            ' Restarts the self-test period by setting temp1 back to '0' and
                            ' hor_ini and fecha to the current local time. The time is formatted
                            ' 24-hour and the date day-first, so 9:05:03 pm is stored as 21:05:03.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(cuenta_m7) & "' and num_part = '" & sql_txt(num_part_m7) & "'")
                        End If
                    End If
                End If
                If Not rs3 Is Nothing Then
                    If rs3.State > 0 Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs3 Is Nothing Then
                    If rs3.State > 0 Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - autotest - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try
            Return True
        Catch ex As Exception
            ' Reached only by exceptions raised outside the inner Try blocks, such as one from
            ' elim_tmp. It releases any recordset still held before logging, so none stays open
            ' after the function returns.
            Err.Clear()
            If Not rs1 Is Nothing Then
                If rs1.State > 0 Then
                    rs1.Close()
                End If
                rs1 = Nothing
            End If
            If Not RCierre_m7 Is Nothing Then
                If RCierre_m7.State > 0 Then
                    RCierre_m7.Close()
                End If
                RCierre_m7 = Nothing
            End If
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            If Not rs3 Is Nothing Then
                If rs3.State > 0 Then
                    rs3.Close()
                End If
                rs3 = Nothing
            End If
            ' This log context names no step, which tells these failures apart from the per-step
            ' entries.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre -  " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
        End Try

    End Function

End Module
