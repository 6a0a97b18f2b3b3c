' Runs two background maintenance jobs against the shared ADODB connection dbs. elimina_ape_cie
' loops without end: each pass reads the pending APNR/CINR rows from temporales and looks up the
' matching active apertura or cierre record. It deletes each pending row that qualifies, first
' writing it to history through Module1.hist_dat when the recorded time is not earlier than the
' event's time. It then sleeps a second and sets the elimina_ape_cie flag in control_servicios.
' resta_db_fecha purges rows older than 90 days from three message-history tables, and both
' routines report errors through Module1.errors_log or the event log instead of rethrowing.
Imports System.ServiceProcess
Imports ADODB
Imports System.Security.Cryptography
Imports System.Management
Imports System.Timers
Partial Module control
    ''' <summary>
    ''' The outer Do loop has no exit condition, so this call blocks its thread indefinitely and
    ''' returns only when an exception escapes the loop into the outer Catch.
    ''' </summary>
    Friend Sub elimina_ape_cie()
        Dim rst_ape_cie, rst_datos, rst_horario As Recordset
        Dim cmd_datos As Command
        Try
            ' Each pass re-queries temporales, so rows added since the previous pass are picked
            ' up; deletions go through dbs.Execute rather than through this read-only cursor.
            Do
                rst_ape_cie = New Recordset
                rst_ape_cie.Open("select * from temporales where codigo = 'APNR' or codigo = 'CINR'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Do While rst_ape_cie.EOF = False
                    If rst_ape_cie.Fields("codigo").Value.ToString = "APNR" Then
                        Try
                            rst_datos = New Recordset
                            cmd_datos = New Command
                            cmd_datos.ActiveConnection = dbs
                            ' Only apertura rows flagged '1' for the same cuenta_mst and num_part
                            ' count, and only the first row returned is examined.
                            cmd_datos.CommandText = "select * from apertura where cuenta_mst = ? and num_part = ? and apertura = '1'"
                            cmd_datos.Parameters.Append(cmd_datos.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, rst_ape_cie.Fields("cuenta_mst").Value.ToString))
                            cmd_datos.Parameters.Append(cmd_datos.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, rst_ape_cie.Fields("num_part").Value.ToString))
                            rst_datos.Open(cmd_datos, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ' With no matching apertura row the pending row is left untouched and
                            ' is examined again on the next pass.
                            If rst_datos.EOF = False Then
                                Try
                                    ' Acts only when the apertura date equals Module1.fecha_mon,
                                    ' both parsed as dd/MM/yyyy; any other format throws, the
                                    ' inner Catch logs it, and the row stays for the next pass.
                                    If DateTime.Compare(Date.ParseExact(rst_datos.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), Date.ParseExact(Module1.fecha_mon, "dd/MM/yyyy", Nothing)) = 0 Then
                                        ' Times are compared as zero-padded 24-hour "HH:mm:ss"
                                        ' strings, so text order matches time order ("09:15:00" <
                                        ' "14:02:30"); if the apertura time is strictly earlier,
                                        ' the pending row is deleted with no history entry.
                                        If Format(DateTime.Parse(rst_datos.Fields("hora").Value.ToString), "HH:mm:ss") < Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss") Then
                                            dbs.Execute("delete from temporales where indice = " & rst_ape_cie.Fields("indice").Value)
                                        Else
                                            ' The two branches differ only in the user label
                                            ' written to history; the Boolean returned by hist_dat
                                            ' is ignored in both.
                                            If Module1.idioma = "English" Then
                                                ' hora is reduced to its time of day by formatting
                                                ' and re-parsing, while fecha keeps the dd/MM/yyyy
                                                ' parse.
                                                If Module1.hist_dat(rst_ape_cie.Fields("cuenta_mst").Value.ToString, rst_ape_cie.Fields("num_part").Value.ToString, rst_ape_cie.Fields("codigo").Value.ToString, rst_ape_cie.Fields("tipo").Value.ToString, CInt(rst_ape_cie.Fields("prioridad").Value.ToString), rst_ape_cie.Fields("descripcion").Value.ToString, rst_ape_cie.Fields("nom_cuenta").Value.ToString, rst_ape_cie.Fields("particion").Value.ToString, CDate(Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss")), Date.ParseExact(rst_ape_cie.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), "Automatic Registration System", rst_ape_cie.Fields("receptor").Value.ToString, rst_ape_cie.Fields("linea").Value.ToString) = True Then
                                                End If
                                            Else
                                                Module1.hist_dat(rst_ape_cie.Fields("cuenta_mst").Value.ToString, rst_ape_cie.Fields("num_part").Value.ToString, rst_ape_cie.Fields("codigo").Value.ToString, rst_ape_cie.Fields("tipo").Value.ToString, CInt(rst_ape_cie.Fields("prioridad").Value.ToString), rst_ape_cie.Fields("descripcion").Value.ToString, rst_ape_cie.Fields("nom_cuenta").Value.ToString, rst_ape_cie.Fields("particion").Value.ToString, CDate(Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss")), Date.ParseExact(rst_ape_cie.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), "Registro Automático del Sistema", rst_ape_cie.Fields("receptor").Value.ToString, rst_ape_cie.Fields("linea").Value.ToString)
                                            End If
                                            ' The delete runs whatever hist_dat returns; if
                                            ' hist_dat throws, the delete is skipped and the row
                                            ' is handled again on the next pass.
                                            dbs.Execute("delete from temporales where indice = " & rst_ape_cie.Fields("indice").Value)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Errors in the date and time logic go to the service's event
                                    ' log, not errors_log, and the pending row is kept.
                                    Module1.eventlog_control.WriteEntry("Error elimina_ape_cie - APNR " + ex.Message)
                                End Try
                            End If
                            ' The recordset is closed only on this success path; the Catch below
                            ' just drops the reference.
                            rst_datos.Close()
                            rst_datos = Nothing
                        Catch ex As Exception
                            rst_datos = Nothing
                            ' A failure building or opening the lookup is logged with tag "1" and
                            ' processing continues with the next pending row.
                            Module1.errors_log(ex.Message, "Servicio Control - control - elimina_ape_cie 1")
                            Err.Clear()
                        End Try
                    ElseIf rst_ape_cie.Fields("codigo").Value.ToString = "CINR" Then
                        ' Mirrors the APNR branch against the cierre table, requiring cierre =
                        ' '1'.
                        Try
                            rst_datos = New Recordset
                            cmd_datos = New Command
                            cmd_datos.ActiveConnection = dbs
                            cmd_datos.CommandText = "select * from cierre where cuenta_mst = ? and num_part = ? and cierre = '1'"
                            cmd_datos.Parameters.Append(cmd_datos.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, rst_ape_cie.Fields("cuenta_mst").Value.ToString))
                            cmd_datos.Parameters.Append(cmd_datos.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, rst_ape_cie.Fields("num_part").Value.ToString))
                            rst_datos.Open(cmd_datos, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rst_datos.EOF = False Then
                                Try
                                    If DateTime.Compare(Date.ParseExact(rst_datos.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), Date.ParseExact(Module1.fecha_mon, "dd/MM/yyyy", Nothing)) = 0 Then
                                        If Format(DateTime.Parse(rst_datos.Fields("hora").Value.ToString), "HH:mm:ss") < Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss") Then
                                            dbs.Execute("delete from temporales where indice = " & rst_ape_cie.Fields("indice").Value)
                                        Else
                                            If Module1.idioma = "English" Then
                                                If Module1.hist_dat(rst_ape_cie.Fields("cuenta_mst").Value.ToString, rst_ape_cie.Fields("num_part").Value.ToString, rst_ape_cie.Fields("codigo").Value.ToString, rst_ape_cie.Fields("tipo").Value.ToString, CInt(rst_ape_cie.Fields("prioridad").Value.ToString), rst_ape_cie.Fields("descripcion").Value.ToString, rst_ape_cie.Fields("nom_cuenta").Value.ToString, rst_ape_cie.Fields("particion").Value.ToString, CDate(Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss")), Date.ParseExact(rst_ape_cie.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), "Automatic Registration System", rst_ape_cie.Fields("receptor").Value.ToString, rst_ape_cie.Fields("linea").Value.ToString) = True Then
                                                End If
                                            Else
                                                Module1.hist_dat(rst_ape_cie.Fields("cuenta_mst").Value.ToString, rst_ape_cie.Fields("num_part").Value.ToString, rst_ape_cie.Fields("codigo").Value.ToString, rst_ape_cie.Fields("tipo").Value.ToString, CInt(rst_ape_cie.Fields("prioridad").Value.ToString), rst_ape_cie.Fields("descripcion").Value.ToString, rst_ape_cie.Fields("nom_cuenta").Value.ToString, rst_ape_cie.Fields("particion").Value.ToString, CDate(Format(DateTime.Parse(rst_ape_cie.Fields("hora").Value.ToString), "HH:mm:ss")), Date.ParseExact(rst_ape_cie.Fields("fecha").Value.ToString, "dd/MM/yyyy", Nothing), "Registro Automático del Sistema", rst_ape_cie.Fields("receptor").Value.ToString, rst_ape_cie.Fields("linea").Value.ToString)
                                            End If
                                            dbs.Execute("delete from temporales where indice = " & rst_ape_cie.Fields("indice").Value)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Same handling as in the APNR branch, tagged CINR in the
                                    ' event log.
                                    Module1.eventlog_control.WriteEntry("Error elimina_ape_cie - CINR " + ex.Message)
                                End Try
                            End If
                            rst_datos.Close()
                            rst_datos = Nothing
                        Catch ex As Exception
                            rst_datos = Nothing
                            Module1.errors_log(ex.Message, "Servicio Control - control - elimina_ape_cie 2")
                            Err.Clear()
                        End Try
                    End If
                    ' MoveNext runs whatever the branch outcome, so one failing row cannot stall
                    ' the pass.
                    rst_ape_cie.MoveNext()
                Loop
                rst_ape_cie.Close()
                rst_ape_cie = Nothing
                ' The one-second pause limits how often temporales is polled.
                Threading.Thread.Sleep(1000)

                ' After every pass the elimina_ape_cie column is set to 'True' on every
                ' control_servicios row, or a row is inserted when the table is empty; failures
                ' here are swallowed and the loop continues.
                rst_horario = New Recordset
                Try
                    rst_horario.Open("select elimina_ape_cie from control_servicios", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_horario.EOF = False Then
                        dbs.Execute("update control_servicios set elimina_ape_cie ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(elimina_ape_cie) value ('True')")
                    End If
                    rst_horario.Close()
                    rst_horario = Nothing
                Catch ex As Exception
                    Err.Clear()
                    If rst_horario Is Nothing = False Then
                        If rst_horario.State > ObjectStateEnum.adStateClosed Then
                            rst_horario.Close()
                        End If
                        rst_horario = Nothing
                    End If
                End Try
            Loop
        Catch ex As Exception
            ' Reached only by an exception escaping the loop, such as one from opening or
            ' iterating rst_ape_cie, which ends the method; references are dropped without Close.
            Try
                If rst_ape_cie Is Nothing = False Then
                    rst_ape_cie = Nothing
                End If

                If rst_datos Is Nothing = False Then
                    rst_datos = Nothing
                End If
                Try
                    ' A failure while logging is swallowed, so nothing propagates to the caller.
                    Module1.errors_log(ex.Message, "Servicio Control - control - elimina_ape_cie 3")
                Catch ex1 As Exception
                    Err.Clear()
                End Try
                Err.Clear()
            Catch ex_p As Exception
                Try
                    ' Logs the original exception, tagged "4", if the cleanup above itself failed.
                    Module1.errors_log(ex.Message, "Servicio Control - control - elimina_ape_cie 4")
                Catch ex1 As Exception
                    Err.Clear()
                End Try
                Err.Clear()
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from three history tables every row whose fecha is before a cutoff 90 days before
    ''' today.
    ''' </summary>
    Private Sub resta_db_fecha()
        Try
            Dim Hoy, FechaResult As DateTime
            Dim fecha_parseada As String
            ' Now is taken to UTC and back to local; the ShortDate string assigned into a DateTime
            ' drops the time of day, using the current culture to parse it.
            Hoy = Now().ToUniversalTime
            Hoy = FormatDateTime(Hoy.ToLocalTime, DateFormat.ShortDate)
            ' Rows dated exactly 90 days back survive, because each delete uses a strict < against
            ' this cutoff.
            FechaResult = Hoy.AddDays(-90)
            ' The yyyy-MM-dd form sorts chronologically whether fecha is stored as text or as a
            ' date.
            fecha_parseada = Format(FechaResult, "yyyy-MM-dd")

            ' Each table is purged in its own Try, so one table's failure on the ISO string does
            ' not prevent the others.
            Try
                dbs.Execute("delete from correos_hst where fecha < '" + fecha_parseada + "'")
            Catch ex As Exception
                Err.Clear()
                ' The fallback concatenates FechaResult, which converts through the current
                ' culture's default date string; if this also throws, the outer Catch logs it and
                ' the remaining tables are skipped.
                dbs.Execute("delete from correos_hst where fecha < '" + FechaResult + "'")
            End Try

            Try
                dbs.Execute("delete from sms_msj_hst where fecha < '" + fecha_parseada + "'")
            Catch ex As Exception
                Err.Clear()
                ' Same retry pattern for the SMS history table.
                dbs.Execute("delete from sms_msj_hst where fecha < '" + FechaResult + "'")
            End Try

            Try
                dbs.Execute("delete from whats_msj_hst where fecha < '" + fecha_parseada + "'")
            Catch ex As Exception
                Err.Clear()
                ' Same retry pattern for the WhatsApp history table.
                dbs.Execute("delete from whats_msj_hst where fecha < '" + FechaResult + "'")
            End Try
        Catch ex As Exception
            ' Any escaping error is logged once via errors_log, and a failure of the logging
            ' itself is swallowed.
            Err.Clear()
            Try
                Module1.errors_log(ex.Message, "Control de Eventos - control - resta_db_fecha")
            Catch ex1 As Exception
                Err.Clear()
            End Try
        End Try
    End Sub

End Module
