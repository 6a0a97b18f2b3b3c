' Runs the service's endless background loops. inactividad checks every partition for inactivity
' past its allowed number of days and raises an event when the limit is passed. autotest scans the
' autotest table and hands each complete row to revisa_autotest on its own thread; a third loop,
' crt_aper_cie, is only started here. Both loops shown share the ADODB connection dbs, pause one
' second after each pass, set their own flag column in control_servicios to 'True', then jump back
' to the top with GoTo until an exception escapes to the outer Catch.
Imports System.Threading
Imports System.Management
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.ServiceProcess
Imports Microsoft.Win32
Partial Module control
    ''' <summary>
    ''' Each field holds the thread most recently created by its starter function, which overwrites
    ''' it on every call.
    ''' </summary>
    Friend thread_autotest As Thread
    Friend thread_aper_cie As Thread
    Friend thread_inactividad As Thread
    ''' <summary>
    ''' Starts crt_aper_cie on a background thread, so it does not keep the process alive. If
    ''' creating or starting the thread throws, the Catch builds a fresh thread and tries once more;
    ''' a second failure propagates to the caller.
    ''' </summary>
    Private Function inicia_crt_apt_cie() As Boolean
        Try
            thread_aper_cie = New Thread(AddressOf crt_aper_cie)
            thread_aper_cie.IsBackground = True
            thread_aper_cie.Start()
        Catch ex As Exception
            Err.Clear()
            thread_aper_cie = New Thread(AddressOf crt_aper_cie)
            thread_aper_cie.IsBackground = True
            thread_aper_cie.Start()
        End Try
    End Function

    ''' <summary>
    ''' Same start-and-retry-once pattern as inicia_crt_apt_cie, applied to the autotest loop.
    ''' </summary>
    Private Function inicia_autotest() As Boolean
        Try
            thread_autotest = New Thread(AddressOf autotest)
            thread_autotest.IsBackground = True
            thread_autotest.Start()
        Catch ex As Exception
            Err.Clear()
            thread_autotest = New Thread(AddressOf autotest)
            thread_autotest.IsBackground = True
            thread_autotest.Start()
        End Try
    End Function

    ''' <summary>
    ''' Builds a command on dbs whose ? placeholders are filled in order from valores. Each value
    ''' becomes an adVarChar input parameter sized to its own length. Nothing is sent as "", and the
    ''' size never drops below 1, so "abc" gets size 3 and "" gets size 1.
    ''' </summary>
    Private Function comando_param(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            Dim texto As String = If(valor, "")
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' One pass reads every row of particiones. The cutoff is fecha_mon minus the inactividad days.
    ''' A partition fires when both the cutoff and today's date are later than fecha_inact. Example:
    ''' if fecha_mon is 20 days after fecha_inact, inactividad 15 puts the cutoff 5 days after
    ''' fecha_inact, so the row fires; inactividad 30 puts the cutoff before it, so the row does
    ''' not.
    ''' </summary>
    Friend Sub inactividad()
        Dim rs As ADODB.Recordset
        Try
' GoTo target at the end of each pass; the locals below are re-declared and reset at the start of
' every pass.
Inatividad:
            Dim rs1 As ADODB.Recordset
            Dim fecha_inact As DateTime
            Dim mifecha As Date = Now
            mifecha = mifecha.ToUniversalTime
            Dim dia_dif As DateTime = Nothing
            Dim num As Integer = 0
            Dim tiempo_in As String = ""
            ' Converts the current time to UTC and back to local, then round-trips it through a
            ' short-date string. This leaves today's date at midnight, so it compares cleanly
            ' against the date-only fecha_inact.
            Dim fecha_act As Date = CDate(FormatDateTime(mifecha.ToLocalTime, DateFormat.ShortDate))

            rs = New ADODB.Recordset
            rs.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Do While Not rs.EOF
                Try
                    If Not IsDBNull(rs.Fields("inactividad").Value) Then
                        If rs.Fields("inactividad").Value.ToString <> "" Then
                            num = 0
                            ' Val reads only the leading numeric part, so non-numeric text gives
                            ' 0. A value of 0 makes the cutoff equal fecha_mon itself.
                            num = Val(rs.Fields("inactividad").Value.ToString)
                            If Not IsDBNull(rs.Fields("fecha_inact").Value) Then
                                If rs.Fields("fecha_inact").Value.ToString <> "" Then
                                    ' Uses an exact dd/MM/yyyy layout with the current culture.
                                    ' Text in any other layout throws, and the Catch near the end
                                    ' of the loop skips that row.
                                    fecha_inact = DateTime.ParseExact(rs.Fields("fecha_inact").Value.ToString, "dd/MM/yyyy", Nothing)
                                    Try
                                        ' If fecha_mon does not parse, the error goes to the event
                                        ' log and dia_dif keeps the value it already held.
                                        dia_dif = DateTime.ParseExact(fecha_mon, "dd/MM/yyyy", Nothing)
                                    Catch ex As Exception
                                        eventlog_control.WriteEntry("error inactividad dia_dif" & ex.Message)
                                    End Try
                                    dia_dif = dia_dif.AddDays(0 - num)
                                    ' Both comparisons are strict, so a fecha_inact equal to the
                                    ' cutoff or to today does not fire.
                                    If DateTime.Compare(dia_dif, fecha_inact) > 0 Then
                                        If DateTime.Compare(fecha_act, fecha_inact) > 0 Then
                                            ' Stamps fecha_mon into fecha_inact before raising
                                            ' anything. Later passes with the same fecha_mon then
                                            ' give a cutoff no later than fecha_inact, so the
                                            ' partition cannot fire again until another
                                            ' inactividad days have passed.
                                            comando_param("update particiones  set fecha_inact = ? where cuenta_mst = ? and num_part = ?", fecha_mon, rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString).Execute()
                                            ' The event path below runs only when
                                            ' cuenta_deshabilita returns False.
                                            If Not cuenta_deshabilita(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, "TIEX", "0", "0", "0", "0") Then
                                                rs1 = New ADODB.Recordset
                                                ' Resolves the client's estacion. tiempo_in takes
                                                ' that station number only if it exists in
                                                ' estaciones; an unknown station, an empty value or
                                                ' a missing client all give "0".
                                                rs1.Open(comando_param("select * from cliente where cuenta = ?", rs.Fields("cuenta_mst").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                                If Not rs1.EOF Then
                                                    If Not IsDBNull(rs1.Fields("estacion").Value) And rs1.Fields("estacion").Value.ToString <> "" Then
                                                        Dim rs2 As New ADODB.Recordset
                                                        rs2.Open(comando_param("select * from estaciones where numero = ?", rs1.Fields("estacion").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                                        If rs2.EOF Then
                                                            tiempo_in = "0"
                                                        Else
                                                            tiempo_in = rs1.Fields("estacion").Value.ToString
                                                        End If
                                                        rs2.Close()
                                                    Else
                                                        tiempo_in = "0"
                                                    End If
                                                Else
                                                    tiempo_in = "0"
                                                End If
                                                rs1.Close()
                                                rs1 = Nothing
                                                Dim rs3 As New ADODB.Recordset
                                                ' When the resolved station is absent from
                                                ' deshabilita_est, the event goes to busca_falto_dlg
                                                ' on a new thread. Otherwise it is written directly
                                                ' through hist_dat with the automatic-dispatch text.
                                                rs3.Open(comando_param("select * from deshabilita_est where numero = ?", tiempo_in), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                                If rs3.EOF Then
                                                    If idioma = "English" Then
                                                        ' Slots 0 to 7 carry account, account name,
                                                        ' partition, the two event texts, the code, the
                                                        ' literal "6" and the partition number; slot 8 stays
                                                        ' Nothing. Both language branches fill the same
                                                        ' slots and differ only in text.
                                                        Dim parms(8) As String
                                                        parms(0) = rs.Fields("cuenta_mst").Value.ToString
                                                        parms(1) = rs.Fields("nom_cuenta").Value.ToString
                                                        parms(2) = rs.Fields("particion").Value.ToString
                                                        parms(3) = "OVERRUN INACTIVITY"
                                                        parms(4) = "DOWNTIME EXCEEDED"
                                                        parms(5) = "TIEX"
                                                        parms(6) = "6"
                                                        parms(7) = rs.Fields("num_part").Value.ToString
                                                        ' IsBackground is not set here, so this runs as a
                                                        ' foreground thread, unlike the loops started by the
                                                        ' inicia functions.
                                                        thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                                                        thread_sin_ap_glg.Start(parms)
                                                    Else
                                                        Dim parms(8) As String
                                                        parms(0) = rs.Fields("cuenta_mst").Value.ToString
                                                        parms(1) = rs.Fields("nom_cuenta").Value.ToString
                                                        parms(2) = rs.Fields("particion").Value.ToString
                                                        parms(3) = "INACTIVIDAD EXCEDIDA"
                                                        parms(4) = "TIEMPO DE INACTIVIDAD EXCEDIDO"
                                                        parms(5) = "TIEX"
                                                        parms(6) = "6"
                                                        parms(7) = rs.Fields("num_part").Value.ToString
                                                        thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                                                        thread_sin_ap_glg.Start(parms)
                                                    End If
                                                Else
                                                    If idioma = "English" Then
                                                        ' hora_mon and fecha_mon are parsed with the current
                                                        ' culture. The Boolean result of hist_dat is not
                                                        ' acted on in either language branch.
                                                        If hist_dat(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, "TIEX", "OVERRUN INACTIVITY", "6", "OVERRUN INACTIVITY", rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, DateTime.Parse(hora_mon), DateTime.Parse(fecha_mon), "Automatic Dispatch System - No Procedure Selected Event", "0", "0") Then

                                                        End If
                                                    Else
                                                        hist_dat(rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, "TIEX", "INACTIVIDAD EXCEDIDA", "6", "TIEMPO DE INACTIVIDAD EXCEDIDO", rs.Fields("nom_cuenta").Value.ToString, rs.Fields("particion").Value.ToString, DateTime.Parse(hora_mon), DateTime.Parse(fecha_mon), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", "0", "0")
                                                    End If
                                                End If
                                                ' Closes rs3 only if it is still open.
                                                If rs3.State > 0 Then
                                                    rs3.Close()
                                                    rs3 = Nothing
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Swallows any per-row failure so one bad row does not stop the scan; MoveNext
                    ' below still runs.
                    Err.Clear()
                End Try
                rs.MoveNext()
            Loop
            If rs.State > 0 Then
                rs.Close()
                rs = Nothing
            End If
            ' Throttles the loop to roughly one full pass per second plus query time.
            Threading.Thread.Sleep(1000)
            ' Marks the loop as alive by setting inactividad to 'True' on every control_servicios
            ' row, or by inserting a row when the table is empty. Failures here are cleared and
            ' the loop continues.
            Dim rs99 As New ADODB.Recordset
            Try
                rs99.Open("select inactividad from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs99.EOF Then
                    dbs.Execute("update control_servicios set inactividad ='True'")
                Else
                    dbs.Execute("insert into control_servicios(inactividad) value ('True')")
                End If
                rs99.Close()
            Catch ex As Exception
                Err.Clear()
                If Not rs99 Is Nothing Then
                    If rs99.State > 0 Then
                        rs99.Close()
                    End If
                    rs99 = Nothing
                End If
            End Try
            ' Restarts the pass; the method leaves only through the outer Catch.
            GoTo Inatividad
        Catch ex As Exception
            ' Reached when something outside the per-row Try fails, such as opening particiones.
            ' rs is closed, the message goes to errors_log, and the thread then ends.
            Try
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Try
                errors_log(ex.Message, "Servicio Control - control - inactividad")
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Same start-and-retry-once pattern, applied to the inactividad loop.
    ''' </summary>
    Private Function inicia_inactividad() As Boolean
        Try
            thread_inactividad = New Thread(AddressOf inactividad)
            thread_inactividad.IsBackground = True
            thread_inactividad.Start()
        Catch ex As Exception
            Err.Clear()
            thread_inactividad = New Thread(AddressOf inactividad)
            thread_inactividad.IsBackground = True
            thread_inactividad.Start()
        End Try
    End Function

    ''' <summary>
    ''' Each pass starts one revisa_autotest thread for every autotest row whose hor_ini, intervalo
    ''' and fecha are all non-null. Because passes repeat about every second, each qualifying row is
    ''' handed off again on every pass.
    ''' </summary>
    Friend Sub autotest()
        Dim rs As ADODB.Recordset
        Try
Autotest:
            Try
                rs = New ADODB.Recordset
                rs.Open("select * from autotest", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                Do While Not rs.EOF
                    Try
                        If Not IsDBNull(rs.Fields("hor_ini").Value) AndAlso Not IsDBNull(rs.Fields("intervalo").Value) AndAlso Not IsDBNull(rs.Fields("fecha").Value) Then 'Asignación de variables

                            ' Slots 0 to 3 identify account and partition, 4 holds hor_ini, 5
                            ' fecha and 6 intervalo; slot 7 stays Nothing.
                            Dim parms(7) As String
                            Try
                                parms(0) = rs.Fields("cuenta_mst").Value.ToString

                                parms(1) = rs.Fields("nom_cuenta").Value.ToString

                                parms(2) = rs.Fields("num_part").Value.ToString

                                parms(3) = rs.Fields("particion").Value.ToString

                                ' Each value is parsed with an exact layout and formatted back,
                                ' which checks it and normalizes its text. A mismatch throws
                                ' before the thread starts. Slots are filled in the order 5, 6, 4,
                                ' so when fecha fails, parms(6) in the logged message is still
                                ' Nothing.
                                parms(5) = Format(DateTime.ParseExact(rs.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), "dd/MM/yyyy")

                                parms(6) = Format(DateTime.ParseExact(rs.Fields("intervalo").Value.ToString, "HH:mm:ss", Nothing), "HH:mm:ss")

                                parms(4) = Format(DateTime.ParseExact(rs.Fields("hor_ini").Value.ToString, "HH:mm:ss", Nothing), "HH:mm:ss")

                                Dim threadmsg As New Thread(AddressOf revisa_autotest)
                                threadmsg.Start(parms)

                            Catch ex As Exception
                                eventlog_control.WriteEntry("Error loop autotest " & parms(6) & ex.Message)

                            End Try

                        End If
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Error Autotest" & ex.Message)

                    End Try
                    rs.MoveNext()
                Loop
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If

            Catch ex As Exception
                ' A failure opening or walking the table is logged to the event log, and the loop
                ' still sleeps, writes its flag and repeats.
                Err.Clear()
                eventlog_control.WriteEntry("Autotest  Open Rst- " & ex.Message)
            End Try
            Threading.Thread.Sleep(1000)
            Dim rs99 As New ADODB.Recordset
            Try
                ' Same liveness flag as in inactividad, using the autotest column.
                rs99.Open("select autotest from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs99.EOF Then
                    dbs.Execute("update control_servicios set autotest ='True'")
                Else
                    dbs.Execute("insert into control_servicios(autotest) value ('True')")
                End If
                rs99.Close()
            Catch ex As Exception
                Err.Clear()
                If Not rs99 Is Nothing Then
                    If rs99.State > 0 Then
                        rs99.Close()
                    End If
                    rs99 = Nothing
                End If
            End Try
            ' Restarts the pass; only an exception outside the inner Try blocks reaches the outer
            ' Catch and ends the thread.
            GoTo Autotest
        Catch ex As Exception

            Try
                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                eventlog_control.WriteEntry("Autotest  Loop While- " & ex.Message)
            Catch ex1 As Exception
            End Try
            Try
                ' Resets contador_autotest to 0 before the error is logged and the thread ends.
                contador_autotest = 0
                errors_log(ex.Message, "Servicio Control - control - autotest")
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Sub
End Module
