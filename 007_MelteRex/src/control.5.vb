' Checks, for one account partition, whether scheduled opening and closing events arrived on time.
' It reads the apertura and cierre tables through the shared ADO connection dbs and compares their
' stored times with configured times and the current clock. Times are formatted to text and
' assigned back to Date, so every comparison is of time of day on the default date, with the
' current time cut to whole minutes. When an alert condition holds, a nine-slot string array
' (account, name, partition, two message texts chosen by idioma, an event code, "6", partition
' number) goes to busca_falto_dlg on a new thread held in the shared field thread_sin_ap_glg.
' Exceptions are caught and logged through errors_log and eventlog_control, and recordsets are
' released before leaving.
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Math
Imports System.Threading
Imports System.Management
Imports ADODB
Imports System.Timers

Partial Module control

    ''' <summary>
    ''' Raises a CINR alert when an opening flagged '1' exists for the partition, no closing flagged
    ''' '1' exists, and the deadline built from the opening time and hora_ret_cie has already
    ''' passed. Nothing is checked unless aper_1 is 1 and hora_ret_cie differs from hora_blk; cier_1
    ''' is not read. Exceptions end in the outer Catch, which frees both recordsets and logs the
    ''' message instead of propagating it.
    ''' </summary>
    Private Function sin_apertura_ret_cierr(ByVal cuenta As String, ByVal particion As String, ByVal nom_cuenta As String, ByVal num_part As String, ByVal hora_ret_cie As Date, ByVal aper_1 As Integer, ByVal cier_1 As Integer) As Boolean

        Dim rs_sin_apertura_ret_cierr, rs_sin_apertura_ret_cierr_1 As Recordset
        Dim hora_ret_cie_b, hora_ap As Date
        Dim hora_blk As Date
        Dim hora_blk_act As Date
        Dim fecha_ap As Date
        ' Created up front so the outer Catch can test and close it even when the closing query
        ' never runs; a new Recordset has State 0 (closed) until Open.
        rs_sin_apertura_ret_cierr = New RecordsetClass
        Try

            Try
                ' Formatting to "HH:mm:ss" text and assigning back to a Date keeps only the time,
                ' so hora_blk is midnight on 1/1/0001, the same value as an unassigned Date; it
                ' serves as the "no time set" marker.
                hora_blk = Format(Date.Parse("00:00:00"), "HH:mm:ss")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr / hora_blk " & cuenta & " - " & hora_blk)
                eventlog_control.WriteEntry("error sin apertura ret cierr hora_blk" & ex.Message)
            End Try

            ' ShortTime drops the seconds, so the clock is compared at minute resolution: at
            ' 08:30:45 this holds 08:30, and a deadline of 08:30:00 does not count as passed until
            ' 08:31.
            hora_blk_act = FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime)

            If aper_1 = 1 Then
                ' Only continues when hora_ret_cie carries a time other than hora_blk; a value
                ' equal to it skips the whole check.
                If hora_ret_cie <> hora_blk Or (IsDBNull(hora_ret_cie)) = True Then

                    rs_sin_apertura_ret_cierr_1 = New RecordsetClass
                    Dim cmd_apertura As New ADODB.Command
                    cmd_apertura.ActiveConnection = dbs
                    cmd_apertura.CommandText = "select * from apertura where cuenta_mst = ? and num_part = ? and apertura = '1'"
                    ' Appending "" turns Nothing into an empty string, and Math.Max keeps the
                    ' declared size at least 1 because an ADO variable-length parameter needs a
                    ' positive size; "" gives size 1, "1234" gives size 4.
                    cmd_apertura.Parameters.Append(cmd_apertura.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta & "")), cuenta & ""))
                    cmd_apertura.Parameters.Append(cmd_apertura.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part & "")), num_part & ""))
                    ' Read-only dynamic cursor; only the first matching row is read below.
                    rs_sin_apertura_ret_cierr_1.Open(cmd_apertura, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    ' Without an opening flagged '1' there is nothing to time the closing against,
                    ' so the recordset is just released after the If blocks.
                    If rs_sin_apertura_ret_cierr_1.EOF = False Then
                        Try
                            ' The stored date must be in dd/MM/yyyy; any other layout throws, is
                            ' logged with the raw text, and the check goes on.
                            fecha_ap = Date.ParseExact(rs_sin_apertura_ret_cierr_1.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing)
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr / fecha_ap " & cuenta & " - " & rs_sin_apertura_ret_cierr_1.Fields("fecha").Value.ToString)
                            eventlog_control.WriteEntry("error sin apertura ret cierr 1er  loop" & ex.Message)
                        End Try
                        Try
                            ' On a parse failure hora_ap keeps its Date default (midnight), and
                            ' that value feeds the deadline below.
                            hora_ap = Format(Date.Parse(rs_sin_apertura_ret_cierr_1.Fields("hora").Value.ToString), "HH:mm:ss")
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr / hora_ap" & cuenta & " - " & rs_sin_apertura_ret_cierr_1.Fields("hora").Value.ToString)
                            eventlog_control.WriteEntry("error sin apertura ret cierr 2nd  loop" & ex.Message)
                        End Try
                        rs_sin_apertura_ret_cierr = New RecordsetClass

                        Dim cmd_cierre As New ADODB.Command
                        cmd_cierre.ActiveConnection = dbs
                        ' Any closing flagged '1' for the same account and partition means the
                        ' closing arrived, so the function leaves without an alert.
                        cmd_cierre.CommandText = "select * from cierre WHERE cuenta_mst = ? and num_part = ? and cierre = '1'"
                        cmd_cierre.Parameters.Append(cmd_cierre.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta & "")), cuenta & ""))
                        cmd_cierre.Parameters.Append(cmd_cierre.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part & "")), num_part & ""))
                        rs_sin_apertura_ret_cierr.Open(cmd_cierre, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        ' Both recordsets are closed and released before Exit Function because the
                        ' cleanup after the If blocks is skipped on this path.
                        If rs_sin_apertura_ret_cierr.EOF = False Then
                            rs_sin_apertura_ret_cierr_1.Close()
                            rs_sin_apertura_ret_cierr_1 = Nothing
                            rs_sin_apertura_ret_cierr.Close()
                            rs_sin_apertura_ret_cierr = Nothing
                            Exit Function

                        Else
                            ' The closing recordset is no longer needed, but the opening one stays
                            ' open until after the alert decision.
                            rs_sin_apertura_ret_cierr.Close()
                            rs_sin_apertura_ret_cierr = Nothing

                            Try
                                ' sumar_horas_ctr_ap_ci receives the opening time and hora_ret_cie
                                ' as "HH:mm:ss" text, and its result is parsed back to a time-only
                                ' Date used as the closing deadline.
                                hora_ret_cie_b = Format(Date.Parse(sumar_horas_ctr_ap_ci(Format(hora_ap, "HH:mm:ss"), Format(hora_ret_cie, "HH:mm:ss"))), "HH:mm:ss")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr / sumar horas" & cuenta & " - " & sumar_horas_ctr_ap_ci(hora_ap, hora_ret_cie))
                                eventlog_control.WriteEntry("error sin apertura ret cierr hora_ret_35" & ex.Message)
                            End Try

                            ' Deadline already behind the clock: deadline 18:30 and hora_blk_act
                            ' 18:45 gives 18:30 < 18:45 and a CINR alert; with hora_blk_act at
                            ' 18:30 no alert is raised yet.
                            If hora_ret_cie_b < hora_blk_act Then
                                If idioma = "English" Then
                                    ' Upper bound 8 gives nine slots; slots 0 to 7 are filled
                                    ' (account, account name, partition, short text, long text,
                                    ' code, "6", partition number) and slot 8 stays Nothing. Only
                                    ' the two texts differ between the language branches.
                                    Dim tab_evts(8) As String
                                    tab_evts(0) = cuenta
                                    tab_evts(1) = nom_cuenta
                                    tab_evts(2) = particion
                                    tab_evts(3) = "CLOSING NOT RECEIVED"
                                    tab_evts(4) = "CLOSING NOT RECEIVED"
                                    tab_evts(5) = "CINR"
                                    tab_evts(6) = "6"
                                    tab_evts(7) = num_part
                                    ' The alert runs on its own thread and is not awaited;
                                    ' thread_sin_ap_glg is a shared field, so each new alert
                                    ' replaces the reference to the previous thread.
                                    thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                    thread_sin_ap_glg.Start(tab_evts)

                                Else
                                    Dim tab_evts(8) As String
                                    tab_evts(0) = cuenta
                                    tab_evts(1) = nom_cuenta
                                    tab_evts(2) = particion
                                    tab_evts(3) = "CIERRE NO RECIBIDO"
                                    tab_evts(4) = "CIERRE NO RECIBIDO"
                                    tab_evts(5) = "CINR"
                                    tab_evts(6) = "6"
                                    tab_evts(7) = num_part
                                    thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                    thread_sin_ap_glg.Start(tab_evts)

                                End If

                                ' Set to Nothing so the common cleanup after the If blocks skips
                                ' it.
                                rs_sin_apertura_ret_cierr_1.Close()
                                rs_sin_apertura_ret_cierr_1 = Nothing
                            End If

                        End If

                    End If

                    ' Common release for the paths that did not already close it: no opening
                    ' found, or deadline not yet passed. Checking State first avoids calling Close
                    ' on a recordset that is not open.
                    If rs_sin_apertura_ret_cierr_1 IsNot Nothing Then
                        If rs_sin_apertura_ret_cierr_1.State > 0 Then
                            rs_sin_apertura_ret_cierr_1.Close()
                        End If
                        rs_sin_apertura_ret_cierr_1 = Nothing
                    End If

                End If

            End If

        Catch ex As Exception
            ' Either recordset may be Nothing, closed or open depending on where the error arose,
            ' so each is checked before closing; failures here are swallowed so the log call still
            ' runs.
            Try
                If rs_sin_apertura_ret_cierr_1 IsNot Nothing Then
                    If rs_sin_apertura_ret_cierr_1.State > 0 Then
                        rs_sin_apertura_ret_cierr_1.Close()
                    End If
                    rs_sin_apertura_ret_cierr_1 = Nothing
                End If
                If rs_sin_apertura_ret_cierr IsNot Nothing Then
                    If rs_sin_apertura_ret_cierr.State > 0 Then
                        rs_sin_apertura_ret_cierr.Close()
                    End If
                    rs_sin_apertura_ret_cierr = Nothing
                End If

            Catch ex_1 As Exception
                Err.Clear()
            End Try
            Try
                errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr")
            Catch ex_1 As Exception
                Err.Clear()
            End Try
            ' The error is fully absorbed; the caller never sees an exception from inside the
            ' outer Try.
            Err.Clear()

        End Try


    End Function

    ''' <summary>
    ''' Decides from an 11-slot argument array whether a partition gets a CINB or an APNR alert, and
    ''' only once the slot-4 time has passed today. When the apertura flag is 0 and a closing
    ''' flagged 1, dated fecha_mon and later than the slot-4 time exists, the check ends, raising
    ''' CINB first if the slot-5 time is after both that closing and the clock. Otherwise APNR is
    ''' raised while the slot-5 time has not passed and aper_1 is not 1. turno True suppresses both
    ''' alerts; with aper_1 = 1, very_cierre can end the check first.
    ''' </summary>
    Private Function sin_apertura(ByVal variable_ap As Object()) As Boolean

        Dim rs_sin_apertura_2, rs_sin_apertura_cierr_2 As Recordset
        ' Slots are read by position: 0 account, 1 partition, 2 account name, 3 partition number,
        ' 4 and 5 fecha_ap_lim and hora_ap_lim, 6 aper_1, 7 cier_1, 8 and 9 fecha_ci_lim and
        ' hora_ci_lim, 10 turno. An array shorter than 11 throws here, before any Try, so the
        ' error reaches the caller.
        Dim cuenta As Object = variable_ap(0)


        Dim particion As Object = variable_ap(1)

        Dim cuenta_nom As Object = variable_ap(2)
        Dim num_part As Object = variable_ap(3)
        Dim fecha_ap_lim As Object = variable_ap(4)
        Dim hora_ap_lim As Object = variable_ap(5)
        ' Val yields 0 for text that does not start with a number, so such a flag behaves like 0.
        Dim aper_1 As Integer = Val(variable_ap(6))
        Dim cier_1 As Integer = Val(variable_ap(7))
        Dim fecha_ci_lim As Object = variable_ap(8)
        Dim hora_ci_lim As Object = variable_ap(9)
        ' This implicit Boolean conversion also runs outside the Try; a value such as "abc" throws
        ' InvalidCastException to the caller.
        Dim turno As Boolean = variable_ap(10)


        ' The outer Try catches failures of the four Date.Parse calls below and anything thrown by
        ' the inner Catch itself; it writes only the message to the event log.
        Try

            ' su valor de fecha, hora de apertura

            Dim rst_fecha As Date = Format(Date.Parse(fecha_ap_lim), "HH:mm:ss")
            ' Each value is reduced to its time of day on 1/1/0001 whatever date it carried, so it
            ' compares directly with hora_real. rst_fecha_ci and rst_hora_ci are only passed on to
            ' very_cierre.
            Dim rst_hora As Date = Format(Date.Parse(hora_ap_lim), "HH:mm:ss")
            Dim rst_fecha_ci As Date = Format(Date.Parse(fecha_ci_lim), "HH:mm:ss")
            Dim rst_hora_ci As Date = Format(Date.Parse(hora_ci_lim), "HH:mm:ss")

            Dim hora_real As Date
            ' Current time to the minute only, on the default date, so it is comparable with the
            ' values above.
            hora_real = FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime)
            'ultima fecha x conversion de texto a fecha
            Dim fecha_blk_1 As Date
            Dim hora_blk_1 As Date
            ' Midnight on the default date, used below as the "no time set" marker.
            hora_blk_1 = Format(Date.Parse("00:00:00"), "HH:mm:ss")
            Dim fecha_ap As Date
            Dim hora_ap As Date

            Try
                If aper_1 = 1 Then
                    ' A True from very_cierre ends the check for this partition with no queries or
                    ' alerts.
                    If very_cierre(cuenta, num_part, cuenta_nom, particion, rst_hora, rst_fecha, rst_hora_ci, rst_fecha_ci, aper_1) = True Then
                        Exit Function
                    End If
                End If
                'busca fecha y hora de apertura
                If rst_fecha <> hora_blk_1 Or rst_fecha = fecha_blk_1 Then
                    ' Nothing is checked until the slot-4 time has passed: with rst_fecha 08:00, a
                    ' run at 07:59 does nothing and a run at 08:01 goes on.
                    If rst_fecha < hora_real Then
                        Try
                            rs_sin_apertura_2 = New RecordsetClass
                            Dim cmd_apertura As New ADODB.Command
                            cmd_apertura.ActiveConnection = dbs
                            ' Unlike the CINR check, this query does not filter on the apertura
                            ' flag; the first row's flag is tested below.
                            cmd_apertura.CommandText = "select * from apertura where cuenta_mst = ? and num_part = ?"
                            cmd_apertura.Parameters.Append(cmd_apertura.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta & "")), cuenta & ""))
                            cmd_apertura.Parameters.Append(cmd_apertura.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part & "")), num_part & ""))
                            rs_sin_apertura_2.Open(cmd_apertura, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ' With no apertura row, processing skips to closing this recordset and
                            ' then to the APNR decision.
                            If rs_sin_apertura_2.EOF = False Then
                                Try
                                    If IsDBNull(rs_sin_apertura_2.Fields("fecha").Value) = False Then
                                        fecha_ap = Nothing

                                        Try
                                            ' An unparsable date ends the check without an alert;
                                            ' the recordset is closed first because the later
                                            ' cleanup would not run.
                                            fecha_ap = Date.ParseExact(rs_sin_apertura_2.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing)
                                        Catch ex As Exception
                                            Err.Clear()
                                            eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap fecha apertura err fecha- " & rs_sin_apertura_2.Fields("fecha").Value.ToString & ex.Message)
                                            rs_sin_apertura_2.Close()
                                            rs_sin_apertura_2 = Nothing
                                            Exit Function
                                        End Try
                                        ' Only a row whose flag reads 0 (or is not numeric) leads
                                        ' to the closing lookup; any other flag goes straight to
                                        ' the APNR decision.
                                        If Val(rs_sin_apertura_2.Fields("apertura").Value.ToString) = 0 Then
                                            'fecha y hora de cierre, para uso general

                                            rs_sin_apertura_cierr_2 = New RecordsetClass
                                            Dim cmd_cierre As New ADODB.Command
                                            cmd_cierre.ActiveConnection = dbs
                                            ' All closing rows for the partition are selected; the
                                            ' first row's date, time and flag decide.
                                            cmd_cierre.CommandText = "select * from cierre WHERE cuenta_mst = ? and num_part = ?"
                                            cmd_cierre.Parameters.Append(cmd_cierre.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta & "")), cuenta & ""))
                                            cmd_cierre.Parameters.Append(cmd_cierre.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part & "")), num_part & ""))
                                            rs_sin_apertura_cierr_2.Open(cmd_cierre, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                            ' An empty cierre result falls through to closing that
                                            ' recordset and then to the APNR decision.
                                            If rs_sin_apertura_cierr_2.EOF = False Then
                                                Try
                                                    If Not IsDBNull(rs_sin_apertura_cierr_2.Fields("fecha").Value) Then
                                                        fecha_ap = Nothing
                                                        Try
                                                            ' fecha_ap is reused for the closing date; a parse
                                                            ' failure logs, closes both recordsets and ends the
                                                            ' check.
                                                            fecha_ap = Date.ParseExact(rs_sin_apertura_cierr_2.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing)
                                                        Catch ex As Exception
                                                            Err.Clear()
                                                            eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap fecha cierre err fecha- " & fecha_ap & ex.Message)
                                                            rs_sin_apertura_2.Close()
                                                            rs_sin_apertura_2 = Nothing
                                                            rs_sin_apertura_cierr_2.Close()
                                                            rs_sin_apertura_cierr_2 = Nothing
                                                            Exit Function
                                                        End Try
                                                        If Not IsDBNull(rs_sin_apertura_cierr_2.Fields("hora").Value) Then
                                                            hora_ap = Nothing
                                                            Try
                                                                ' As with the date, a bad time ends the check after
                                                                ' releasing both recordsets.
                                                                hora_ap = Format(Date.Parse(rs_sin_apertura_cierr_2.Fields("hora").Value.ToString), "HH:mm:ss")
                                                            Catch ex As Exception
                                                                Err.Clear()
                                                                eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap hora cierre - " & hora_ap & ex.Message)
                                                                rs_sin_apertura_2.Close()
                                                                rs_sin_apertura_2 = Nothing
                                                                rs_sin_apertura_cierr_2.Close()
                                                                rs_sin_apertura_cierr_2 = Nothing
                                                                Exit Function
                                                            End Try
                                                            ' fecha_mon is module-level text in dd/MM/yyyy; a
                                                            ' closing dated any other day is ignored and the
                                                            ' APNR decision follows.
                                                            If fecha_ap = Date.ParseExact(fecha_mon, "dd/MM/yyyy", Nothing) Then

                                                                ' A closing later than the slot-4 time ends the
                                                                ' check in every case; only the alert in between
                                                                ' depends on further tests.
                                                                If hora_ap > rst_fecha Then
                                                                    ' CINB needs the closing flagged 1 and the slot-5
                                                                    ' time after both the closing time and the clock:
                                                                    ' slot-4 08:00, slot-5 20:00, closing 12:00, now
                                                                    ' 13:00 gives 12:00 > 08:00, 20:00 > 12:00 and 20:00
                                                                    ' > 13:00, so CINB is raised unless turno is True.
                                                                    If Val(rs_sin_apertura_cierr_2.Fields("cierre").Value.ToString) = 1 Then
                                                                        'begin parche inic
                                                                        If rst_hora > hora_ap Then
                                                                            If rst_hora > hora_real Then
                                                                                If turno = False Then
                                                                                    If idioma = "English" Then
                                                                                        ' Same nine-slot layout as the CINR alert, with the
                                                                                        ' CINB code and texts, started on its own thread
                                                                                        ' through the shared thread_sin_ap_glg field.
                                                                                        Dim tab_evts(8) As String
                                                                                        tab_evts(0) = cuenta
                                                                                        tab_evts(1) = cuenta_nom
                                                                                        tab_evts(2) = particion
                                                                                        tab_evts(3) = "IMPROPER CLOSE"
                                                                                        tab_evts(4) = "IMPROPER OR ANTICIPATED CLOSE"
                                                                                        tab_evts(5) = "CINB"
                                                                                        tab_evts(6) = "6"
                                                                                        tab_evts(7) = num_part
                                                                                        thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                                                                        thread_sin_ap_glg.Start(tab_evts)
                                                                                    Else
                                                                                        Dim tab_evts(8) As String
                                                                                        tab_evts(0) = cuenta
                                                                                        tab_evts(1) = cuenta_nom
                                                                                        tab_evts(2) = particion
                                                                                        tab_evts(3) = "CIERRE INDEBIDO"
                                                                                        tab_evts(4) = "CIERRE INDEBIDO O ANTICIPADO"
                                                                                        tab_evts(5) = "CINB"
                                                                                        tab_evts(6) = "6"
                                                                                        tab_evts(7) = num_part
                                                                                        thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                                                                        thread_sin_ap_glg.Start(tab_evts)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                        ' termina parche inic

                                                                    End If
                                                                    ' Both recordsets are released before leaving; the
                                                                    ' APNR decision is never reached from this path.
                                                                    rs_sin_apertura_2.Close()
                                                                    rs_sin_apertura_2 = Nothing

                                                                    rs_sin_apertura_cierr_2.Close()
                                                                    rs_sin_apertura_cierr_2 = Nothing

                                                                    Exit Function
                                                                End If
                                                            End If
                                                        End If

                                                    End If
                                                Catch ex As Exception
                                                    ' Any error while reading the closing row releases
                                                    ' both recordsets, logs, and ends the check without
                                                    ' an alert.
                                                    Err.Clear()
                                                    If rs_sin_apertura_2 IsNot Nothing Then
                                                        If rs_sin_apertura_2.State > 0 Then
                                                            rs_sin_apertura_2.Close()
                                                        End If
                                                        rs_sin_apertura_2 = Nothing
                                                    End If
                                                    If rs_sin_apertura_cierr_2 IsNot Nothing Then
                                                        If rs_sin_apertura_cierr_2.State > 0 Then
                                                            rs_sin_apertura_cierr_2.Close()
                                                        End If
                                                        rs_sin_apertura_cierr_2 = Nothing
                                                    End If
                                                    eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap cierre 1" & ex.Message)
                                                    Exit Function
                                                End Try

                                            End If

                                            ' Reached when the closing row was missing, undated,
                                            ' not from fecha_mon or not after the slot-4 time;
                                            ' processing continues to the APNR decision.
                                            rs_sin_apertura_cierr_2.Close()
                                            rs_sin_apertura_cierr_2 = Nothing

                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    If rs_sin_apertura_2 IsNot Nothing Then
                                        If rs_sin_apertura_2.State > 0 Then
                                            rs_sin_apertura_2.Close()
                                        End If
                                        rs_sin_apertura_2 = Nothing
                                    End If
                                    eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap apertura 3- " & ex.Message)
                                    Exit Function
                                End Try

                            End If
                            ' The apertura recordset is closed here on every path that did not
                            ' leave earlier.
                            rs_sin_apertura_2.Close()
                            rs_sin_apertura_2 = Nothing
                        Catch ex As Exception
                            ' Covers the query itself failing, such as an unusable dbs connection;
                            ' the check ends without an alert.
                            Err.Clear()
                            If rs_sin_apertura_2 IsNot Nothing Then
                                If rs_sin_apertura_2.State > 0 Then
                                    rs_sin_apertura_2.Close()
                                End If
                                rs_sin_apertura_2 = Nothing
                            End If
                            eventlog_control.WriteEntry("Servicio Control - control - sin_apertura - rst_apertura_sin_apert_sap apertura 4 - " & ex.Message)
                            Exit Function
                        End Try

                        ' ap post cierre

                        If (rst_hora <> hora_blk_1 Or rst_hora = fecha_blk_1) AndAlso rst_hora < hora_real Then
                            ' When the slot-5 time is already earlier than the clock, no APNR
                            ' alert is raised.
                            Exit Function
                        Else
                            ' This branch is only reached with rst_fecha already below hora_real,
                            ' so aper_1 = 1 always leaves here; APNR is raised only when aper_1 is
                            ' not 1.
                            If aper_1 = 1 And rst_fecha < hora_real Then
                                Exit Function
                            Else
                                ' turno True suppresses the APNR alert as it does CINB.
                                If turno = False Then
                                    If idioma = "English" Then
                                        ' Same nine-slot alert layout with code APNR and the event
                                        ' value "6".
                                        Dim tab_evts(8) As String
                                        tab_evts(0) = cuenta
                                        tab_evts(1) = cuenta_nom
                                        tab_evts(2) = particion
                                        tab_evts(3) = "OPENING Not RECEIVED"
                                        tab_evts(4) = "OPENING Not RECEIVED"
                                        tab_evts(5) = "APNR"
                                        tab_evts(6) = "6"
                                        tab_evts(7) = num_part
                                        thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                        thread_sin_ap_glg.Start(tab_evts)
                                    Else
                                        Dim tab_evts(8) As String
                                        tab_evts(0) = cuenta
                                        tab_evts(1) = cuenta_nom
                                        tab_evts(2) = particion
                                        tab_evts(3) = "APERTURA NO RECIBIDA"
                                        tab_evts(4) = "APERTURA NO RECIBIDA"
                                        tab_evts(5) = "APNR"
                                        tab_evts(6) = "6"
                                        tab_evts(7) = num_part
                                        thread_sin_ap_glg = New Thread(New ParameterizedThreadStart(AddressOf busca_falto_dlg))
                                        thread_sin_ap_glg.Start(tab_evts)

                                    End If
                                End If
                            End If
                        End If

                    End If

                End If

            Catch ex As Exception
                ' Both recordsets may be in any state here, so each is checked for Nothing and for
                ' being open before Close; a cleanup failure is swallowed so that logging still
                ' happens.
                Try
                    If rs_sin_apertura_2 IsNot Nothing Then
                        If rs_sin_apertura_2.State > 0 Then
                            rs_sin_apertura_2.Close()
                        End If
                        rs_sin_apertura_2 = Nothing
                    End If
                    If rs_sin_apertura_cierr_2 IsNot Nothing Then
                        If rs_sin_apertura_cierr_2.State > 0 Then
                            rs_sin_apertura_cierr_2.Close()
                        End If
                        rs_sin_apertura_cierr_2 = Nothing
                    End If
                Catch ex_1 As Exception
                    Err.Clear()
                End Try
                Try
                    ' Unlike the outer Catch, this one logs to errors_log as well as to the event
                    ' log.
                    errors_log(ex.Message, "Servicio Control - control - sin_apertura")
                    eventlog_control.WriteEntry("Servicio Control - control - sin_apertura " & ex.Message)
                Catch ex_1 As Exception
                    Err.Clear()
                End Try
                Err.Clear()
            End Try

        Catch ex As Exception
            ' Only the exception message is written, without the account or partition.
            Err.Clear()
            eventlog_control.WriteEntry(ex.Message)
        End Try
    End Function

End Module
