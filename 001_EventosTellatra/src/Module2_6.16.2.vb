' Marks an account partition as closed by running four independent table updates against the
' shared connection dbs and calling elim_tmp between the third and fourth. The cierre row is
' upserted with the fecha_mon and hora_mon values, apertura and horario rows are updated only if
' they already exist, and an autotest row is reset only when it is not synchronous. Each table
' step has its own Try, so a failing step is logged and the next one still runs. Only a failure
' outside those steps, such as one raised by elim_tmp, makes the function return False.
Imports System.ServiceProcess
Imports System.Configuration.Install

Partial Module Module2_6

    ''' <summary>
    ''' The four arguments identify the partition. They are used escaped inside SQL, but raw in the
    ''' error-log messages.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m6 As String, ByVal num_part_m6 As String, ByVal nom_cuenta_m6 As String, ByVal particion_m6 As String) As Boolean
        Dim rs_evento As ADODB.Recordset
        Dim rs_test As ADODB.Recordset
        Dim rs_evento_cierre As ADODB.Recordset
        Dim rs_evento_apertura As ADODB.Recordset
        ' Doubling single quotes keeps each value inside its quoted SQL literal, so O'Brien is
        ' sent as 'O''Brien'.
        Dim cuenta_sql As String = Replace(cuenta_m6, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m6, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m6, "'", "''")
        Dim particion_sql As String = Replace(particion_m6, "'", "''")

        Try
            Try
                rs_evento_cierre = New ADODB.RecordsetClass
                With rs_evento_cierre
                    ' The read-only query only tests whether a row exists for this account and
                    ' partition. Its fields are never read.
                    .Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not .EOF() Then
                        ' An existing row keeps its nom_cuenta and particion, and only the closed
                        ' flag and the time of the event are overwritten.
                        dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                    Else
                        ' With no row yet, a new one is created carrying all four values, so
                        ' cierre ends up holding exactly one closed row per cuenta_mst and
                        ' num_part pair.
                        dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                    ' The recordset is closed before the update path leaves the With block, so the
                    ' Catch below finds it already set to Nothing.
                    If Not rs_evento_cierre Is Nothing Then
                        If rs_evento_cierre.State > 0 Then
                            rs_evento_cierre.Close()
                        End If
                        rs_evento_cierre = Nothing
                    End If
                End With
            Catch ex As Exception
                ' The exception is swallowed after logging, which lets the apertura, horario and
                ' autotest steps still run when cierre fails.
                Err.Clear()
                If Not rs_evento_cierre Is Nothing Then
                    If rs_evento_cierre.State > 0 Then
                        rs_evento_cierre.Close()
                    End If
                    rs_evento_cierre = Nothing
                End If
                errors_log(ex.Message(), "Servicio Eventos - Module2.6 -  varios_cierre - cierre - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            Try
                rs_evento_apertura = New ADODB.RecordsetClass
                With rs_evento_apertura
                    ' Unlike cierre, a missing apertura row is not created. A partition with no
                    ' row there is simply left alone.
                    .Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not .EOF() Then
                        ' Clearing the open flag here pairs with setting cierre = '1' above, so
                        ' the two tables do not both show the partition as open.
                        dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                    End If
                    If Not rs_evento_apertura Is Nothing Then
                        If rs_evento_apertura.State > 0 Then
                            rs_evento_apertura.Close()
                        End If
                        rs_evento_apertura = Nothing
                    End If
                End With
            Catch ex As Exception
                Err.Clear()
                If Not rs_evento_apertura Is Nothing Then
                    If rs_evento_apertura.State > 0 Then
                        rs_evento_apertura.Close()
                    End If
                    rs_evento_apertura = Nothing
                End If
                errors_log(ex.Message(), "Servicio Eventos - Module2.6 -  varios_cierre - apertura - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            Try
                rs_evento = New ADODB.RecordsetClass
                With rs_evento
                    ' The horario table holds both flags in one row, and they are flipped together
                    ' to open '0' and closed '1'.
                    .Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not .EOF() Then
                        dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                    End If
                    If Not rs_evento Is Nothing Then
                        If rs_evento.State > 0 Then
                            rs_evento.Close()
                        End If
                        rs_evento = Nothing
                    End If
                End With
            Catch ex As Exception
                Err.Clear()
                If Not rs_evento Is Nothing Then
                    If rs_evento.State > 0 Then
                        rs_evento.Close()
                    End If
                    rs_evento = Nothing
                End If
                errors_log(ex.Message(), "Servicio Eventos - Module2.6 -  varios_cierre - horario - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try

            ' This call sits outside any inner Try. An exception from it skips the autotest step
            ' and goes to the outer Catch, which makes the function return False.
            elim_tmp(cuenta_m6, num_part_m6, nom_cuenta_m6, particion_m6, "CINR", "RPCI", "")

            Try
                rs_test = New ADODB.RecordsetClass
                With rs_test
                    ' Every column is selected because the sincronico field is read below.
                    .Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not .EOF() Then
                        ' A NULL sincronico counts as neither value, so no reset happens.
                        If Not IsDBNull(rs_test.Fields("sincronico").Value) Then
                            ' The value is compared as text, so only a value whose string form is
                            ' exactly "False" qualifies. "false" or "0" would not match.
                            If rs_test.Fields("sincronico").Value.ToString() = "False" Then
                                ' Converting to UTC and back gives local time, formatted as
                                ' HH:mm:ss for hor_ini and dd/MM/yyyy for fecha. temp1 is reset to
                                ' '0'.
                                dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                            End If

                        End If
                    End If
                    If Not rs_test Is Nothing Then
                        If rs_test.State > 0 Then
                            rs_test.Close()
                        End If
                        rs_test = Nothing
                    End If
                End With
            Catch ex As Exception
                Err.Clear()
                If Not rs_test Is Nothing Then
                    If rs_test.State > 0 Then
                        rs_test.Close()
                    End If
                    rs_test = Nothing
                End If
                errors_log(ex.Message(), "Servicio Eventos - Module2.6 -  varios_cierre - autotest - " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
            End Try
            ' True is returned even when one or more inner steps failed and only logged their
            ' errors.
            Return True
        Catch ex As Exception
            ' Any of the four recordsets may never have been created or may already be Nothing, so
            ' each one is checked before it is closed.
            Err.Clear()
            If Not rs_evento_apertura Is Nothing Then
                If rs_evento_apertura.State > 0 Then
                    rs_evento_apertura.Close()
                End If
                rs_evento_apertura = Nothing
            End If
            If Not rs_evento_cierre Is Nothing Then
                If rs_evento_cierre.State > 0 Then
                    rs_evento_cierre.Close()
                End If
                rs_evento_cierre = Nothing
            End If
            If Not rs_evento Is Nothing Then
                If rs_evento.State > 0 Then
                    rs_evento.Close()
                End If
                rs_evento = Nothing
            End If
            If Not rs_test Is Nothing Then
                If rs_test.State > 0 Then
                    rs_test.Close()
                End If
                rs_test = Nothing
            End If
            errors_log(ex.Message(), "Servicio Eventos - Module2.6 -  varios_cierre -  " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " particion:" & particion_m6)
        End Try
        ' Reached only through the outer Catch, so a failure outside the steps returns False.
        Return False

    End Function

End Module
