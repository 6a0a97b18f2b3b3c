' Records an "account disabled" event in the history for one account partition, then restarts that
' partition's autotest timing when it is not synchronous. The partition lookup runs first and
' supplies the account name and partition label for the history entry through hist_dat_id. The
' autotest update runs second. Each step has its own Try, so a failure in the partition step is
' logged and the autotest step still runs. Both steps rely on the shared connection dbs, the
' language setting idioma, and the errors_log and eventlog_control logging.
Imports System.Data.SqlClient
Partial Public Class modulo_eventos

#Region "Reporte cuentas dehabilitadas y particiones"

    ''' <summary>
    ''' The array must hold at least seven elements in this order: account, partition number,
    ''' subscriber code, first and second account phone, zones and sectors. Indexing happens before
    ''' the outer Try, so a shorter array throws out of the method.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m2() As Object)
        Dim cuenta_mst As Object = array_desh_m2(0)
        Dim num_part As Object = array_desh_m2(1)
        Dim abonado As Object = array_desh_m2(2)
        Dim tel_cta_m1 As Object = array_desh_m2(3)
        Dim tel_cta_m2 As Object = array_desh_m2(4)
        Dim zonas As Object = array_desh_m2(5)
        Dim sectores As Object = array_desh_m2(6)

        Dim rspart As New ADODB.Recordset
        Dim rsautotest As New ADODB.Recordset

        Try

            ' Single quotes are doubled so each value stays inside its SQL literal. The escaped
            ' copies go only into SQL text, while history and log messages get the raw values.
            Dim cuenta_sql As String = Replace(CStr(cuenta_mst), "'", "''")
            Dim part_sql As String = Replace(CStr(num_part), "'", "''")

            Try

                With rspart

                    .Open("select * from particiones where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & part_sql & "'",
                          dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    ' A matching partition row supplies nom_cuenta and particion for the history
                    ' record.
                    If Not .EOF Then
                        ' Any idioma value other than exactly "English" produces the Spanish text.
                        If idioma = "English" Then
                            ' The event code is passed as the string "9", and the last of the
                            ' fourteen slots is Nothing. Converting Now to UTC and back yields
                            ' local time again, so a 14:05:09 clock gives "14:05:09".
                            hist_dat_id({cuenta_mst, num_part, abonado, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", .Fields("nom_cuenta").Value.ToString, .Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", zonas, sectores, Nothing})
                        Else
                            hist_dat_id({cuenta_mst, num_part, abonado, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", .Fields("nom_cuenta").Value.ToString, .Fields("particion").Value.ToString, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", zonas, sectores, Nothing})
                        End If
                    Else
                        ' With no partition row, placeholder text fills the name and partition
                        ' slots so the event is still recorded.
                        If idioma = "English" Then
                            hist_dat_id({cuenta_mst, num_part, abonado, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", zonas, sectores, Nothing})
                        Else
                            hist_dat_id({cuenta_mst, num_part, abonado, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", zonas, sectores, Nothing})
                        End If
                    End If

                    If Not rspart Is Nothing AndAlso .State > 0 Then
                        .Close()
                    End If

                End With

            Catch ex As Exception

                ' Err.Clear resets the legacy Err object before the failure is logged to both the
                ' error log and the event log.
                Err.Clear()
                If Not rspart Is Nothing AndAlso rspart.State > 0 Then
                    rspart.Close()
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - particiones cuenta_desh -  " & cuenta_mst & " num_part: " & num_part & " codigo: " & abonado)
                eventlog_control.WriteEntry("Module2.2 - particiones cuenta_desh " & abonado)

            Finally
                ' The reference is dropped here, so the outer Catch sees Nothing and skips this
                ' recordset.
                rspart = Nothing
            End Try

            Try

                With rsautotest

                    .Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & part_sql & "'",
                          dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If Not .EOF Then
                        ' The update happens only when the row exists, sincronico is not NULL and
                        ' its text is "False". True, NULL or a missing row leave autotest
                        ' untouched.
                        If Not IsDBNull(.Fields("sincronico").Value) Then
                            If .Fields("sincronico").Value.ToString = "False" Then
                                ' The update resets temp1 to '0' and stamps hor_ini and fecha with
                                ' the current local time and date. It is issued directly on dbs
                                ' rather than through the open recordset.
                                dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "', " & _
                                     "fecha = '" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & part_sql & "'")
                            End If
                        End If
                    End If
                    If Not rsautotest Is Nothing AndAlso .State > 0 Then
                        .Close()
                    End If

                End With

            Catch ex As Exception

                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - autotest cuenta_desh -  " & cuenta_mst & " num_part: " & num_part & " codigo: " & abonado)
                eventlog_control.WriteEntry("Module2.2 - autotest cuenta_desh " & abonado)

                If Not rsautotest Is Nothing AndAlso rsautotest.State > 0 Then
                    rsautotest.Close()
                End If

            Finally
                rsautotest = Nothing
            End Try

        Catch ex As Exception

            ' This Catch handles failures outside the two inner blocks, such as CStr failing on an
            ' unconvertible value. The inner Finally blocks have already cleared both references.
            Err.Clear()
            If Not rspart Is Nothing Then
                If rspart.State > 0 Then
                    rspart.Close()
                End If
                rspart = Nothing
            End If
            If Not rsautotest Is Nothing Then
                If rsautotest.State > 0 Then
                    rsautotest.Close()
                End If
                rsautotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - cuenta_desh -  " & cuenta_mst & " num_part: " & num_part & " codigo: " & abonado)
            eventlog_control.WriteEntry("Module2.2 - cuenta_desh " & abonado)

        End Try

    End Sub

#End Region

End Class
