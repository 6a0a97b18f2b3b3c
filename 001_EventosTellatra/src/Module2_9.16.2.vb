' Records that an account partition has been closed, spreading the change across several tables on
' the shared connection dbs. varios_cierre upserts a row in cierre stamped with the shared
' fecha_mon and hora_mon values, clears the open flag in apertura and horario, and calls elim_tmp
' with the codes "CINR" and "RPCI". It then restarts the autotest timer for tests not marked as
' synchronous. Each table step runs in its own Try, so a failure is logged through errors_log and
' the later steps still run.
Partial Module Module2_9
    ''' <summary>
    ''' Returns True once every step has been attempted, even if an inner step failed and was
    ''' logged. It returns False, the Boolean default, only when the outer Catch runs, for example
    ''' when elim_tmp throws. The raw arguments go to elim_tmp and the log text, and only the
    ''' escaped copies go into SQL.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m9 As String, ByVal num_part_m9 As String, ByVal nom_cuenta_m9 As String, ByVal particion_m9 As String) As Boolean
        Dim rts As ADODB.Recordset
        Dim rts1 As ADODB.Recordset
        Dim rts2 As ADODB.Recordset
        Dim rts3 As ADODB.Recordset
        ' Doubling single quotes keeps each value inside its SQL string literal, so a'b becomes
        ' a''b.
        Dim cuenta_sql As String = Replace(cuenta_m9, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m9, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m9, "'", "''")
        Dim particion_sql As String = Replace(particion_m9, "'", "''")
        Try
            Try
                rts = New ADODB.Recordset
                ' The recordset only checks whether the row exists; writes go through dbs.Execute.
                rts.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An existing row for the account and partition is updated in place. Otherwise a
                ' new row is inserted with nom_cuenta and particion, which the update leaves
                ' unchanged.
                If rts.EOF = False Then
                    dbs.Execute("update cierre set cierre = '1', fecha = '" + fecha_mon + "', hora = '" + hora_mon + "' where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'")
                Else
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" + cuenta_sql + "','" + num_part_sql + "','1','" + nom_cuenta_sql + "','" + particion_sql + "','" + fecha_mon + "','" + hora_mon + "')")

                End If
                ' A State above zero means the recordset is open (adStateClosed is 0), so Close is
                ' called only on an open recordset before the reference is dropped.
                If rts IsNot Nothing Then
                    If rts.State > 0 Then
                        rts.Close()
                    End If
                    rts = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object. The exception is then logged with a step
                ' tag such as "cierre" that names the table that failed.
                Err.Clear()
                If rts IsNot Nothing Then
                    If rts.State > 0 Then
                        rts.Close()
                    End If
                    rts = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - cierre - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try

            Try
                rts1 = New ADODB.Recordset
                rts1.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Unlike cierre, apertura is updated only when a row already exists; no row is
                ' created here.
                If rts1.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'")
                End If

                If rts1 IsNot Nothing Then
                    If rts1.State > 0 Then
                        rts1.Close()
                    End If
                    rts1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rts1 IsNot Nothing Then
                    If rts1.State > 0 Then
                        rts1.Close()
                    End If
                    rts1 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try

            Try
                rts2 = New ADODB.Recordset
                rts2.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rts2.EOF = False Then
                    ' Both flags are set in one statement, so horario never shows the partition as
                    ' both open and closed.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'")
                End If
                If rts2 IsNot Nothing Then
                    If rts2.State > 0 Then
                        rts2.Close()
                    End If
                    rts2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rts2 IsNot Nothing Then
                    If rts2.State > 0 Then
                        rts2.Close()
                    End If
                    rts2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - horario - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            ' This call sits outside any inner Try, so an exception here jumps to the outer Catch,
            ' skips the autotest step and makes the function return False.
            elim_tmp(cuenta_m9, num_part_m9, nom_cuenta_m9, particion_m9, "CINR", "RPCI", "")

            Try
                rts3 = New ADODB.Recordset
                rts3.Open("select * from autotest where cuenta_mst = '" + cuenta_sql + "' and num_part = '" + num_part_sql + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rts3.EOF = False Then
                    ' A null sincronico skips the reset. Otherwise the field's string form must
                    ' equal "False" exactly, as a Boolean False converts, so True or any other
                    ' text also skips it.
                    If Not IsDBNull(rts3.Fields("sincronico").Value) Then
                        If rts3.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting to UTC and back yields the local time. At 2:05:09 PM
                            ' hor_ini becomes "14:05:09", and fecha uses day/month/year order.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If rts3 IsNot Nothing Then
                    If rts3.State > 0 Then
                        rts3.Close()
                    End If
                    rts3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If rts3 IsNot Nothing Then
                    If rts3.State > 0 Then
                        rts3.Close()
                    End If
                    rts3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - autotest - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
            End Try
            Return True

        Catch ex As Exception
            Err.Clear()
            ' Closes whichever recordsets are still referenced, because the exception may have
            ' come from outside an inner handler.
            If rts1 IsNot Nothing Then
                If rts1.State > 0 Then
                    rts1.Close()
                End If
                rts1 = Nothing
            End If
            If rts IsNot Nothing Then
                If rts.State > 0 Then
                    rts.Close()
                End If
                rts = Nothing
            End If
            If rts2 IsNot Nothing Then
                If rts2.State > 0 Then
                    rts2.Close()
                End If
                rts2 = Nothing
            End If
            If rts3 IsNot Nothing Then
                If rts3.State > 0 Then
                    rts3.Close()
                End If
                rts3 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre -  " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)
        End Try

    End Function

End Module
