Imports ADODB

Module Module2_6

    ''' <summary>
    ''' Records a partition closure in five steps (cierre, apertura, horario, elim_tmp, autotest).
    ''' Each database step has its own Try, so a failure in one is logged with its step name and the
    ''' following steps still run.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m6 As String, ByVal num_part_m6 As String, ByVal nom_cuenta_m6 As String, ByVal particion_m6 As String) As Boolean
        Dim rs3, rs4, rs5, rs6 As ADODB.Recordset
        Dim rs2 As Object
        ' Quotes are doubled before the values go into SQL literals, so a value a'b becomes a''b.
        ' The original values are kept for elim_tmp and the log messages.
        Dim cuenta_sql As String = Replace(cuenta_m6, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m6, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m6, "'", "''")
        Dim particion_sql As String = Replace(particion_m6, "'", "''")
        Try
            Try
                rs3 = New ADODB.Recordset
                ' The select only checks whether a closure row exists for this account and
                ' partition number. That check decides between updating the row and inserting one.
                rs3.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs3.EOF = False Then
                    ' The date and time come from the shared fecha_mon and hora_mon values, not
                    ' from the clock. An existing row keeps its stored nom_cuenta and particion.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & Replace(fecha_mon, "'", "''") & "', hora = '" & Replace(hora_mon, "'", "''") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", rs2)
                Else
                    ' When no row exists, a new one is created with cierre = '1'. It stores the
                    ' name and partition text only at this point.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & Replace(fecha_mon, "'", "''") & "','" & Replace(hora_mon, "'", "''") & "')", rs2)
                End If
                ' State above zero means the recordset is open, so Close is only called on an open
                ' recordset. The reference is then dropped so the outer handler sees Nothing.
                If Not rs3 Is Nothing Then
                    If (rs3.State > 0) Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
            Catch ex As Exception
                ' Clears the legacy VB Err object so its error state does not stay set.
                Err.Clear()
                If Not rs3 Is Nothing Then
                    If (rs3.State > 0) Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If
                ' The " - cierre" label in the context text tells which step failed. The account,
                ' name, partition number and partition text are added so the log entry can be
                ' traced.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  varios_cierre - cierre" & " - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            Try
                rs4 = New ADODB.Recordset
                ' Clearing the opening flag happens only when an apertura row already exists.
                ' Nothing is inserted if there is none.
                rs4.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs4.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", rs2)
                End If
                If Not rs4 Is Nothing Then
                    If (rs4.State > 0) Then
                        rs4.Close()
                    End If
                    rs4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs4 Is Nothing Then
                    If (rs4.State > 0) Then
                        rs4.Close()
                    End If
                    rs4 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  varios_cierre - apertura" & " - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            Try
                rs5 = New ADODB.Recordset
                rs5.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs5.EOF = False Then
                    ' A schedule row gets both flags set in one statement: apertura back to '0'
                    ' and cierre to '1'.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", rs2)
                End If
                If Not rs5 Is Nothing Then
                    If (rs5.State > 0) Then
                        rs5.Close()
                    End If
                    rs5 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs5 Is Nothing Then
                    If (rs5.State > 0) Then
                        rs5.Close()
                    End If
                    rs5 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  varios_cierre - horario" & " - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            ' Temporary records are cleared with the codes CINR and RPCI and an empty third code.
            ' This call sits outside every inner Try, so anything it raises goes to the outer
            ' handler and skips the autotest step.
            elim_tmp(cuenta_m6, num_part_m6, nom_cuenta_m6, particion_m6, "CINR", "RPCI", "")

            Try
                rs6 = New ADODB.Recordset
                rs6.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' Only the first matching row is checked. Its sincronico value must be non-null
                ' and its text must equal "False". A DBNull or True value leaves the test timer
                ' untouched.
                If rs6.EOF = False AndAlso Not IsDBNull(rs6.Fields("sincronico").Value) AndAlso rs6.Fields("sincronico").Value.ToString = "False" Then
                    ' Sets temp1 to '0' and writes the current local time and date as the new
                    ' start. The time uses HH:mm:ss (e.g. 09:05:03) and the date uses dd/MM/yyyy.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", rs2)
                End If
                If Not rs6 Is Nothing Then
                    If (rs6.State > 0) Then
                        rs6.Close()
                    End If
                    rs6 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs6 Is Nothing Then
                    If (rs6.State > 0) Then
                        rs6.Close()
                    End If
                    rs6 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.6 -  varios_cierre - autotest" & " - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            Return True
        Catch ex As Exception
            ' Any recordset still open is closed here, whichever step was running.
            Err.Clear()
            If Not rs4 Is Nothing Then
                If (rs4.State > 0) Then
                    rs4.Close()
                End If
                rs4 = Nothing
            End If
            If Not rs3 Is Nothing Then
                If (rs3.State > 0) Then
                    rs3.Close()
                End If
                rs3 = Nothing
            End If
            If Not rs5 Is Nothing Then
                If (rs5.State > 0) Then
                    rs5.Close()
                End If
                rs5 = Nothing
            End If
            If Not rs6 Is Nothing Then
                If (rs6.State > 0) Then
                    rs6.Close()
                End If
                rs6 = Nothing
            End If
            ' Unlike the inner handlers, this log entry has no step label.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 -  varios_cierre -  " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
    End Function

End Module
