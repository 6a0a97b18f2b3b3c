' Records a closing for one account and partition in the database behind the shared ADODB
' connection dbs, stamped with fecha_mon and hora_mon. varios_cierre upserts the cierre row,
' clears the apertura flag, marks horario closed, calls elim_tmp, then restarts non-synchronous
' autotest timing. Each table step sits in its own Try, so a failure there is sent to errors_log
' and the later steps still run. sql_txt escapes every caller-supplied value before it goes into
' the SQL text.
Imports ADODB

Partial Module Module2_1

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Brien
    ''' becomes O''Brien; Nothing is returned as Nothing, which concatenates as an empty string.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        If valor Is Nothing Then Return valor
        Return valor.Replace("'", "''")
    End Function

    Private Function varios_cierre(ByVal cuenta_m1 As String, ByVal num_part_m1 As String, ByVal nom_cuenta_m1 As String, ByVal particion_m1 As String) As Boolean
        ' Stays False only when the outer Catch runs, because the inner Catch blocks swallow their
        ' own errors and execution still reaches Return True.
        varios_cierre = False
        Dim rst_cierre As Recordset
        Dim rst_apertur As Recordset
        Dim rst_horario As Recordset
        Dim rst_autotest As Recordset

        Try
            Try
                rst_cierre = New Recordset
                ' The read-only query only tests whether a row exists for this account and
                ' partition, which decides between update and insert.
                rst_cierre.Open("select cuenta_mst,num_part from cierre " & _
                                "where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rst_cierre.EOF = False Then
                    ' An existing row keeps its stored nom_cuenta and particion; only the cierre
                    ' flag and the date and time change.
                    dbs.Execute("update cierre set cierre = '1', " & _
                                "fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'")
                Else
                    ' A new row is the only place nom_cuenta_m1 and particion_m1 are written.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & sql_txt(cuenta_m1) & "','" & sql_txt(num_part_m1) & "','1','" & sql_txt(nom_cuenta_m1) & "','" & sql_txt(particion_m1) & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' The recordset is closed before the next step so that no cursor stays open on
                ' this table.
                If Not rst_cierre Is Nothing Then
                    If rst_cierre.State > 0 Then rst_cierre.Close()
                    rst_cierre = Nothing
                End If
            Catch ex As Exception
                ' Clears the legacy Err object so the caught error does not linger into the
                ' following steps.
                Err.Clear()
                If Not rst_cierre Is Nothing Then
                    If rst_cierre.State > 0 Then rst_cierre.Close()
                    rst_cierre = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - cierre - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            Try
                rst_apertur = New Recordset
                rst_apertur.Open("select cuenta_mst,num_part from apertura " & _
                                 "where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Unlike cierre, a missing apertura row is left missing and nothing is inserted.
                If rst_apertur.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'")
                End If
                If Not rst_apertur Is Nothing Then
                    If rst_apertur.State > 0 Then rst_apertur.Close()
                    rst_apertur = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rst_apertur Is Nothing Then
                    If rst_apertur.State > 0 Then rst_apertur.Close()
                    rst_apertur = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            Try
                rst_horario = New Recordset
                rst_horario.Open("select cuenta_mst,num_part from horario " & _
                                 "where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rst_horario.EOF = False Then
                    ' Sets both flags at once, so horario shows closed and not open for this
                    ' partition.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'")
                End If
                If Not rst_horario Is Nothing Then
                    If rst_horario.State > 0 Then rst_horario.Close()
                    rst_horario = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rst_horario Is Nothing Then
                    If rst_horario.State > 0 Then rst_horario.Close()
                    rst_horario = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - horario - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try

            ' This call is outside every inner Try, so an exception from it lands in the outer
            ' Catch, skips the autotest step and makes the function return False.
            elim_tmp(cuenta_m1, num_part_m1, nom_cuenta_m1, particion_m1, "CINR", "RPCI", "")

            Try
                rst_autotest = New Recordset
                rst_autotest.Open("select * from autotest " & _
                                  "where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rst_autotest.EOF Then
                    ' A DBNull sincronico skips the reset, as does any value whose text is not
                    ' exactly "False".
                    If Not IsDBNull(rst_autotest.Fields("sincronico").Value) Then
                        If rst_autotest.Fields("sincronico").Value.ToString = "False" Then
                            ' Converting to universal time and back to local time gives the local
                            ' clock again; the time is written as HH:mm:ss and the date as
                            ' dd/MM/yyyy, as text.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and num_part = '" & sql_txt(num_part_m1) & "'")
                        End If
                    End If
                End If
                If Not rst_autotest Is Nothing Then
                    If rst_autotest.State > 0 Then rst_autotest.Close()
                    rst_autotest = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rst_autotest Is Nothing Then
                    If rst_autotest.State > 0 Then rst_autotest.Close()
                    rst_autotest = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - autotest - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            ' Reached even after inner steps have logged failures, so True means only that no
            ' error escaped to the outer handler.
            Return True

        Catch ex As Exception
            ' Closes every recordset that may still be open; an inner step's own cleanup may
            ' already have released some of them, and the Nothing checks skip those.
            Err.Clear()
            If Not rst_apertur Is Nothing Then
                If rst_apertur.State > 0 Then rst_apertur.Close()
                rst_apertur = Nothing
            End If
            If Not rst_cierre Is Nothing Then
                If rst_cierre.State > 0 Then rst_cierre.Close()
                rst_cierre = Nothing
            End If
            If Not rst_horario Is Nothing Then
                If rst_horario.State > 0 Then rst_horario.Close()
                rst_horario = Nothing
            End If
            If Not rst_autotest Is Nothing Then
                If rst_autotest.State > 0 Then rst_autotest.Close()
                rst_autotest = Nothing
            End If
            ' The log text carries all four inputs so the failing account and partition can be
            ' identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre -  " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
    End Function

End Module
