' Checks whether an alarm event, given as an eight-item array, is already pending in the
' temporales or temporales_bkp tables. If neither table holds it, the code finds the client's
' station, runs group notification, and then either queues the event through temp_dat_id or writes
' it straight to history when the station is listed in deshabilita_est. Two matching time checks
' compare an event's times against a limit widened by a 00:05:59 offset and against the local
' clock, and return True on any error. A small helper returns its argument plus one. Every
' database query uses the shared ADODB connection dbs.
Imports System.Management
Imports ADODB
Partial Module control

    ''' <summary>
    ''' variable_dlg is read by position only, so callers must keep this order: account, partition
    ''' name, partition number, type, time, code, host, day. Item 3 is matched against the tipo
    ''' column.
    ''' </summary>
    Private Sub busca_falto_dlg(ByVal variable_dlg As Object())
        Dim rs As Recordset
        Dim cuenta_Dlg = variable_dlg(0)
        Dim nom_part_Dlg = variable_dlg(1)
        Dim num_part_Dlg = variable_dlg(2)
        Dim num_ext_Dlg = variable_dlg(3)
        Dim hora_dlg = variable_dlg(4)
        Dim codigo_dlg = variable_dlg(5)
        Dim host_dlg = variable_dlg(6)
        Dim dia_Dlg = variable_dlg(7)
        ' This station number keys the deshabilita_est lookup and is passed to temp_dat_id. It
        ' falls back to "0" whenever the client's station can't be confirmed.
        Dim estacion_dlg_num As String

        Try
            rs = New Recordset

            ' Looks for the same event (account, partition name and number, code and type) already
            ' pending. Each value has its single quotes doubled so it can sit inside a SQL string
            ' literal.
            rs.Open("select * from temporales where cuenta_mst = '" & Replace(Convert.ToString(cuenta_Dlg), "'", "''") & "' and nom_cuenta = '" & Replace(Convert.ToString(nom_part_Dlg), "'", "''") & "' and particion = '" & Replace(Convert.ToString(num_part_Dlg), "'", "''") & "' and codigo = '" & Replace(Convert.ToString(codigo_dlg), "'", "''") & "' and tipo = '" & Replace(Convert.ToString(num_ext_Dlg), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' A pending match means the event is already tracked, so nothing more is done.
            If rs.EOF = False Then
                rs.Close()
            Else
                rs.Close()
                rs = New Recordset
                ' The backup table is checked with the same filter, but only when temporales has
                ' no match.
                rs.Open("select * from temporales_bkp where cuenta_mst = '" & Replace(Convert.ToString(cuenta_Dlg), "'", "''") & "' and nom_cuenta = '" & Replace(Convert.ToString(nom_part_Dlg), "'", "''") & "' and particion = '" & Replace(Convert.ToString(num_part_Dlg), "'", "''") & "' and codigo = '" & Replace(Convert.ToString(codigo_dlg), "'", "''") & "' and tipo = '" & Replace(Convert.ToString(num_ext_Dlg), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs.EOF Then
                    Dim rs_lee_cliente As New Recordset
                    rs_lee_cliente.Open("select * from cliente where cuenta = '" & Replace(Convert.ToString(cuenta_Dlg), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rs_lee_cliente.EOF Then
                        ' The station is used only if it is non-null, non-empty and also exists in
                        ' estaciones, and every other path yields "0". Example: a client with
                        ' station "12" but no estaciones row numbered 12 gets "0".
                        If (Not IsDBNull(rs_lee_cliente.Fields("estacion").Value)) And rs_lee_cliente.Fields("estacion").Value.ToString() <> "" Then
                            Dim rs_estaciones As New Recordset

                            rs_estaciones.Open("select * from estaciones where numero = '" & Replace(rs_lee_cliente.Fields("estacion").Value.ToString(), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_estaciones.EOF Then
                                estacion_dlg_num = "0"
                            Else
                                estacion_dlg_num = rs_lee_cliente.Fields("estacion").Value.ToString()
                            End If
                            rs_estaciones.Close()
                        Else
                            estacion_dlg_num = "0"
                        End If
                    Else
                        estacion_dlg_num = "0"
                    End If
                    rs_lee_cliente.Close()
                    rs_lee_cliente = Nothing

                    ' Notification runs for every event that reaches this point, before and
                    ' regardless of the disabled-station check.
                    Call verifica_group_sms_mail_notify(cuenta_Dlg, nom_part_Dlg, num_part_Dlg, num_ext_Dlg, host_dlg, codigo_dlg, hora_dlg, dia_Dlg, "")

                    Dim rs_deshabilita_est As New Recordset
                    ' The station number is joined into the query unquoted as a numeric literal,
                    ' which is why the fallback is the string "0" rather than an empty value.
                    rs_deshabilita_est.Open("select * from deshabilita_est where numero = " & estacion_dlg_num, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' A station absent from deshabilita_est gets the event queued as pending. A
                    ' listed station sends it straight to history with a no-procedure message.
                    If rs_deshabilita_est.EOF Then
                        ' This inner Try keeps a temp_dat_id failure from reaching the outer
                        ' handler and reports it to the Windows event log rather than errors_log.
                        Try
                            Call temp_dat_id(cuenta_Dlg, nom_part_Dlg, num_part_Dlg, num_ext_Dlg, CInt(host_dlg), codigo_dlg, hora_dlg, dia_Dlg, estacion_dlg_num, "", "", "0", "0")
                        Catch ex As Exception
                            Call eventlog_control.WriteEntry("Servicio Control - control - sin apertura busca falto error graba temporales " & ex.Message)
                        End Try
                    Else
                        ' The history text is chosen by the idioma setting, and the Boolean from
                        ' hist_dat is not acted on in either branch. hora_mon and fecha_mon go
                        ' through DateTime.Parse, so a value that doesn't parse throws into the
                        ' outer handler.
                        If idioma = "English" Then
                            If hist_dat(cuenta_Dlg, dia_Dlg, codigo_dlg, num_ext_Dlg, CInt(host_dlg), hora_dlg, nom_part_Dlg, num_part_Dlg, DateTime.Parse(hora_mon), DateTime.Parse(fecha_mon), "Automatic Dispatch System - No Procedure Selected Event", "0", "0") Then
                            End If
                        Else
                            Call hist_dat(cuenta_Dlg, dia_Dlg, codigo_dlg, num_ext_Dlg, CInt(host_dlg), hora_dlg, nom_part_Dlg, num_part_Dlg, DateTime.Parse(hora_mon), DateTime.Parse(fecha_mon), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", "0", "0")
                        End If
                    End If
                    If rs_deshabilita_est.State > 0 Then
                        rs_deshabilita_est.Close()
                        rs_deshabilita_est = Nothing
                    End If
                Else
                    ' A match in the backup table also means the event is known, so the method
                    ' returns here after closing its recordset.
                    rs.Close()
                    rs = Nothing
                    Exit Sub
                End If
            End If
            ' State > 0 means the recordset is still open, and closing only then avoids an error
            ' on one that is already closed.
            If rs.State > 0 Then
                rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            ' Logging is wrapped in its own Try so a failing logger can't throw out of the
            ' handler.
            Try
                Call errors_log(ex.Message, "Servicio Control - control - busca_falto_dlg")
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
            If rs.State > 0 Then
                rs.Close()
                rs = Nothing
            Else
                rs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns False in two cases: the event time hora_suma falls after the widened limit hora_int,
    ''' or an event dated other than today near midnight has hora_ini already behind the current
    ''' clock. Otherwise it returns True.
    ''' </summary>
    Private Function valida_hora(ByVal hora_suma As String, ByVal hora_int As String, ByVal fecha_ats As Date, ByVal hora_ini As String) As Boolean
        Try
            valida_hora = True
            ' Limits below 23:59:59 are widened. Both values are normalized to HH:mm:ss and passed
            ' to sumar_horas_tst, whose result replaces hora_int.
            If TimeSpan.Parse(hora_int) < TimeSpan.Parse("23:59:59") Then
                hora_int = sumar_horas_tst(Format(DateTime.Parse("00:05:59"), "HH:mm:ss"), Format(DateTime.Parse(hora_int), "HH:mm:ss"))
            End If
            ' Example: if the widened limit comes back as 10:05:59, a hora_suma of 10:07:00 is
            ' past it and the function returns False.
            If TimeSpan.Parse(hora_suma) > TimeSpan.Parse(hora_int) Then
                valida_hora = False
                Exit Function
            End If
            ' Dates are compared as short-date strings in the current culture. The round trip
            ' through UTC still yields the local current time.
            If FormatDateTime(fecha_ats, DateFormat.ShortDate) <> FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortDate) Then
                ' This branch applies only to limits after 23:52:00 on an event not dated today,
                ' that is, windows that straddle midnight.
                If TimeSpan.Parse(hora_int) > TimeSpan.Parse("23:52:00") Then
                    If TimeSpan.Parse(hora_ini) < TimeSpan.Parse("23:53:59") Then
                        hora_ini = sumar_horas_tst(Format(DateTime.Parse("00:05:59"), "HH:mm:ss"), Format(DateTime.Parse(hora_ini), "HH:mm:ss"))
                    End If
                    If TimeSpan.Parse(hora_ini) < TimeSpan.Parse(Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")) Then
                        valida_hora = False
                        Exit Function
                    End If
                    ' Reached only when hora_ini parses to more than 23:59:59. The check then
                    ' applies only if fecha_ats is exactly two days before today.
                    If TimeSpan.Parse(hora_ini) > TimeSpan.Parse("23:59:59") Then
                        If FormatDateTime(DateAdd(DateInterval.Day, 2, fecha_ats), DateFormat.ShortDate) = FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortDate) Then
                            If TimeSpan.Parse(hora_ini) < TimeSpan.Parse(Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")) Then
                                valida_hora = False
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
            valida_hora = True
        Catch ex As Exception
            Try
                Call errors_log(ex.Message, "Servicio Control - control - valida_hora")
                valida_hora = True
                Exit Function
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Repeats valida_hora step for step, with the same thresholds and results, and logs its errors
    ''' under the valida_hora label.
    ''' </summary>
    Private Function valida_hora_vig(ByVal hora_suma As String, ByVal hora_int As String, ByVal fecha_ats As Date, ByVal hora_ini As String) As Boolean
        Try
            valida_hora_vig = True
            If TimeSpan.Parse(hora_int) < TimeSpan.Parse("23:59:59") Then
                hora_int = sumar_horas_tst(Format(DateTime.Parse("00:05:59"), "HH:mm:ss"), Format(DateTime.Parse(hora_int), "HH:mm:ss"))
            End If
            If TimeSpan.Parse(hora_suma) > TimeSpan.Parse(hora_int) Then
                valida_hora_vig = False
                Exit Function
            End If
            If FormatDateTime(fecha_ats, DateFormat.ShortDate) <> FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortDate) Then
                If TimeSpan.Parse(hora_int) > TimeSpan.Parse("23:52:00") Then
                    If TimeSpan.Parse(hora_ini) < TimeSpan.Parse("23:53:59") Then
                        hora_ini = sumar_horas_tst(Format(DateTime.Parse("00:05:59"), "HH:mm:ss"), Format(DateTime.Parse(hora_ini), "HH:mm:ss"))
                    End If
                    If TimeSpan.Parse(hora_ini) < TimeSpan.Parse(Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")) Then
                        valida_hora_vig = False
                        Exit Function
                    End If
                    If TimeSpan.Parse(hora_ini) > TimeSpan.Parse("23:59:59") Then
                        If FormatDateTime(DateAdd(DateInterval.Day, 2, fecha_ats), DateFormat.ShortDate) = FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortDate) Then
                            If TimeSpan.Parse(hora_ini) < TimeSpan.Parse(Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")) Then
                                valida_hora_vig = False
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
            valida_hora_vig = True
        Catch ex As Exception
            Try
                Call errors_log(ex.Message, "Servicio Control - control - valida_hora")
                valida_hora_vig = True
                Exit Function
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' numero is passed by value, so the caller's variable is unchanged. At Integer.MaxValue the
    ''' checked addition throws OverflowException.
    ''' </summary>
    Private Function sum_uno(numero As Integer) As Integer
        numero += 1
        sum_uno = numero
    End Function

End Module
