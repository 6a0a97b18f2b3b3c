' Marks one account partition as closed across several tables. It upserts the cierre row, clears
' the apertura flag, sets horario to closed, calls elim_tmp, and restarts the autotest timer for
' non-synchronous entries. Each table step has its own Try, so a failure in one step is logged and
' the next step still runs. The outer handler catches only what escapes those blocks, most
' directly a failure inside elim_tmp.
Imports System.ServiceProcess

Partial Module Module2_7

    ''' <summary>
    ''' Returns True once every step has been attempted, even if some inner steps failed and were
    ''' logged. It returns False only when the outer handler runs.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m7 As String, ByVal num_part_m7 As String, ByVal nom_cuenta_m7 As String, ByVal particion_m7 As String) As Boolean

        ' The recordsets are declared outside the Try blocks so the outer handler can close
        ' whichever one is still open.
        Dim rs6_m As ADODB.Recordset = Nothing
        Dim rs5_m As ADODB.Recordset = Nothing
        Dim rs7_m As ADODB.Recordset = Nothing
        Dim rs8_m As ADODB.Recordset = Nothing
        ' Doubles apostrophes so a value such as O'Hara becomes O''Hara and cannot end the SQL
        ' string literal early. Log messages use the raw parameters instead.
        Dim cuenta_sql As String = Replace(cuenta_m7, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m7, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m7, "'", "''")
        Dim particion_sql As String = Replace(particion_m7, "'", "''")
        Try

            Try

                rs5_m = New ADODB.Recordset
                ' The select only checks whether a row exists, so a read-only cursor is enough.
                rs5_m.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs5_m.EOF Then
                    ' An existing row only gets its flag and timestamp changed. nom_cuenta and
                    ' particion are written only when the insert creates a new row.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", , ADODB.CommandTypeEnum.adCmdUnspecified)
                Else
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')", , ADODB.CommandTypeEnum.adCmdUnspecified)
                End If
                ' Setting the recordset to Nothing after closing it lets the catch block and the
                ' outer handler skip it.
                If Not rs5_m Is Nothing Then
                    If rs5_m.State > 0 Then rs5_m.Close()
                    rs5_m = Nothing
                End If

            Catch ex As Exception
                ' The error is logged and swallowed here, so execution continues with the apertura
                ' step.
                Err.Clear()
                If Not rs5_m Is Nothing Then
                    If rs5_m.State > 0 Then rs5_m.Close()
                    rs5_m = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - cierre - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            Try

                rs6_m = New ADODB.Recordset
                ' The apertura row is updated only if it already exists. No row is inserted when
                ' it is missing.
                rs6_m.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs6_m.EOF Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", , ADODB.CommandTypeEnum.adCmdUnspecified)
                End If
                If Not rs6_m Is Nothing Then
                    If rs6_m.State > 0 Then rs6_m.Close()
                    rs6_m = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not rs6_m Is Nothing Then
                    If rs6_m.State > 0 Then rs6_m.Close()
                    rs6_m = Nothing
                End If
                ' The step label in the message (cierre, apertura, horario, autotest) identifies
                ' which block failed.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - apertura - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            Try

                rs7_m = New ADODB.Recordset
                ' A single update sets horario to closed, with apertura set to '0' and cierre set
                ' to '1'.
                rs7_m.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs7_m.EOF Then
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", , ADODB.CommandTypeEnum.adCmdUnspecified)
                End If
                If Not rs7_m Is Nothing Then
                    If rs7_m.State > 0 Then rs7_m.Close()
                    rs7_m = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not rs7_m Is Nothing Then
                    If rs7_m.State > 0 Then rs7_m.Close()
                    rs7_m = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - horario - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try

            ' This call sits outside any inner Try. If it throws, the autotest step is skipped,
            ' the outer handler logs the error, and the function returns False.
            elim_tmp(cuenta_m7, num_part_m7, nom_cuenta_m7, particion_m7, "CINR", "RPCI", "")

            Try

                rs8_m = New ADODB.Recordset
                ' The whole row is read because the sincronico field is inspected below.
                rs8_m.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs8_m.EOF Then
                    ' A null sincronico leaves autotest untouched, and so does any value whose
                    ' text is not exactly "False". A Boolean false field converts to "False".
                    If Not IsDBNull(rs8_m.Fields("sincronico").Value) Then
                        If rs8_m.Fields("sincronico").Value.ToString = "False" Then
                            ' This resets temp1 and stamps hor_ini and fecha with the local time
                            ' as text. For example, 14:05:09 is written as hor_ini '14:05:09', and
                            ' fecha uses the dd/MM/yyyy pattern.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", , ADODB.CommandTypeEnum.adCmdUnspecified)
                        End If

                    End If
                End If
                If Not rs8_m Is Nothing Then
                    If rs8_m.State > 0 Then rs8_m.Close()
                    rs8_m = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not rs8_m Is Nothing Then
                    If rs8_m.State > 0 Then rs8_m.Close()
                    rs8_m = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre - autotest - " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
            End Try
            ' Reached whenever no exception escapes to the outer handler, regardless of how many
            ' inner steps failed.
            Return True

        Catch ex As Exception
            ' Any of the four recordsets may still be open depending on where the failure
            ' happened, so each one is checked.
            Err.Clear()
            If Not rs6_m Is Nothing Then
                If rs6_m.State > 0 Then rs6_m.Close()
                rs6_m = Nothing
            End If
            If Not rs5_m Is Nothing Then
                If rs5_m.State > 0 Then rs5_m.Close()
                rs5_m = Nothing
            End If
            If Not rs7_m Is Nothing Then
                If rs7_m.State > 0 Then rs7_m.Close()
                rs7_m = Nothing
            End If
            If Not rs8_m Is Nothing Then
                If rs8_m.State > 0 Then rs8_m.Close()
                rs8_m = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 -  varios_cierre -  " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " particion:" & particion_m7)
        End Try

        ' Only reachable from the outer catch, because the Try block returns True. The value 0
        ' converts to False for the Boolean return type.
        Return 0

    End Function

End Module
