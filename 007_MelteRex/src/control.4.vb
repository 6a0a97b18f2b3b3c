' Runs a polling loop that reads every row of the horario table through the shared connection dbs
' on each pass. For each row whose ret_cie_activo flag is on, it picks today's reference closing
' time and the apertura and cierre numbers. It passes these, with the row's account and partition
' fields, to sin_apertura_ret_cierr. After each pass it sleeps one second and sets a 'True' flag
' in control_servicios under the column named after the routine. A failing row is skipped and the
' pass goes on, but a failure outside the row and flag handling closes the schedule recordset,
' logs through errors_log and ends the routine for good.
Imports System.ServiceProcess
Imports System.Management
Imports System.Threading
Imports System.Windows.Forms
Imports System.Environment
Imports Microsoft.Win32

Partial Module control


    ''' <summary>
    ''' Does not return while passes succeed, so a caller blocks here. Each pass rereads the whole
    ''' horario table, so schedule edits take effect on the next pass without a restart.
    ''' </summary>
    Friend Sub busca_falla_retardo_cierres()
        ' These three values are reused across rows. Each weekday branch assigns all three before
        ' calling sin_apertura_ret_cierr, so no row receives values left over from the previous
        ' row.
        Dim hora_cierre_referencia As Date = Nothing
        Dim apertura_vmaq As Integer = 0
        Dim cierre_vmaq As Integer = 0
        Dim hora_actual As Date = Nothing
        Dim weekday_actual As Integer = 0
        ' Declared outside the Try so the outer Catch can still reach and close it after a
        ' failure.
        Dim b_horario As ADODB.Recordset

        Try
            Do While True

                ' With vbMonday as the first day, Monday is 1 and Sunday is 7, matching the seven
                ' branches below. It is computed once per pass, so a pass that crosses midnight
                ' still uses the day on which it started.
                weekday_actual = Weekday(Now, vbMonday)
                Dim now_ut As DateTime = Now
                now_ut = now_ut.ToUniversalTime
                Dim hora1 As Date = FormatDateTime(now_ut.ToLocalTime, vbShortTime)

                b_horario = New ADODB.Recordset
                With b_horario
                    ' Opens a read-only recordset over all rows and columns. This Open sits
                    ' outside the per-row Try, so if it throws, the error goes to the outer Catch
                    ' and ends the routine.
                    .Open("Select * from horario", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not .EOF
                        ' Per-row guard: a time string Date.Parse cannot read, or an error raised
                        ' inside sin_apertura_ret_cierr, only skips this row, because MoveNext
                        ' comes after the Catch.
                        Try
                            If Not IsDBNull(b_horario.Fields("ret_cie_activo").Value) Then
                                ' The flag is compared as text, so only a value whose ToString is
                                ' exactly "True", such as a Boolean true, enables the row; a
                                ' stored "1" does not.
                                If b_horario.Fields("ret_cie_activo").Value.ToString = "True" Then

                                    'LUNES
                                    If weekday_actual = 1 Then
                                        ' The day column is parsed and reformatted before it is
                                        ' compared with midnight, so different spellings compare
                                        ' by time of day. For example, "18:30" becomes "18:30:00"
                                        ' and is used, while "00:00" becomes "00:00:00" and falls
                                        ' to the Else. AndAlso keeps Date.Parse from running on a
                                        ' null.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_lun").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The formatted string is converted back to Date on
                                            ' assignment, so the value passed on carries only a
                                            ' time of day.
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_lun").Value.ToString), "HH:mm:ss")
                                        Else
                                            ' A missing or midnight time is sent on as midnight;
                                            ' how that is treated is up to sin_apertura_ret_cierr.
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        ' And does not short-circuit here, but a null field's
                                        ' ToString is empty, so both tests send a null to the
                                        ' default below.
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            ' Val reads the leading number and stops at the first
                                            ' character it cannot use. For example, "15 min" gives
                                            ' 15 and "abc" gives 0; the Double result is then
                                            ' converted to Integer.
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            ' The string "0" converts implicitly to the Integer 0.
                                            apertura_vmaq = "0"
                                        End If
                                        ' Uses the same parsing and default as apertura, applied
                                        ' to the cierre column.
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        ' The account and partition fields are passed as text.
                                        ' This call is repeated unchanged in every day branch;
                                        ' only the source day column differs.
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'MARTES
                                    If weekday_actual = 2 Then
                                        ' Tuesday branch: the same steps as Monday, reading
                                        ' ret_cie_mar.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_mar").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_mar").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'MIERCOLES
                                    If weekday_actual = 3 Then
                                        ' Wednesday branch: the same steps, reading ret_cie_mie.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_mie").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_mie").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'JUEVES
                                    If weekday_actual = 4 Then
                                        ' Thursday branch: the same steps, reading ret_cie_jue.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_jue").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_jue").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'VIERNES
                                    If weekday_actual = 5 Then
                                        ' Friday branch: the same steps, reading ret_cie_vie.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_vie").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_vie").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'SABADO
                                    If weekday_actual = 6 Then
                                        ' Unlike the other days, Saturday compares the raw field
                                        ' text with "00:00:00" before any parsing. A midnight
                                        ' stored as "00:00" passes this test but is then parsed to
                                        ' "00:00:00", the same value the Else gives. A null still
                                        ' falls to the Else because its ToString is empty.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_sab").Value) And b_horario.Fields("ret_cie_sab").Value.ToString <> "00:00:00" Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_sab").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                    'DOMINGO
                                    If weekday_actual = 7 Then
                                        ' Sunday branch, weekday 7: the same steps as Monday,
                                        ' reading ret_cie_dom.
                                        If Not IsDBNull(b_horario.Fields("ret_cie_dom").Value) AndAlso Format(Date.Parse(b_horario.Fields("ret_cie_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre_referencia = Format(Date.Parse(b_horario.Fields("ret_cie_dom").Value.ToString), "HH:mm:ss")
                                        Else
                                            hora_cierre_referencia = Format(Date.Parse("00:00:00"), "HH:mm:ss")
                                        End If
                                        If Not IsDBNull(b_horario.Fields("apertura").Value) And b_horario.Fields("apertura").Value.ToString <> "" Then
                                            apertura_vmaq = Val(b_horario.Fields("apertura").Value.ToString)
                                        Else
                                            apertura_vmaq = "0"
                                        End If
                                        If Not IsDBNull(b_horario.Fields("cierre").Value) And b_horario.Fields("cierre").Value.ToString <> "" Then
                                            cierre_vmaq = Val(b_horario.Fields("cierre").Value.ToString)
                                        Else
                                            cierre_vmaq = "0"
                                        End If
                                        Call sin_apertura_ret_cierr(b_horario.Fields("cuenta_mst").Value.ToString, b_horario.Fields("particion").Value.ToString, b_horario.Fields("nom_cuenta").Value.ToString, b_horario.Fields("num_part").Value.ToString, hora_cierre_referencia, apertura_vmaq, cierre_vmaq)
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            ' The error is dropped without logging, and the loop continues with
                            ' the next row.
                            Err.Clear()
                        End Try
                        .MoveNext()
                    Loop
                    ' Closing here, before the sleep, keeps the recordset from staying open
                    ' between passes. A Close failure goes to the outer Catch.
                    .Close()
                End With
                ' Released so that the outer Catch finds Nothing if a later step fails, and does
                ' not close it twice.
                b_horario = Nothing

                ' The pause between passes; the actual period is one second plus the time the pass
                ' took.
                Thread.Sleep(1000)

                ' Writes a liveness flag once per completed pass, so the flag keeps being
                ' refreshed only while this loop is running.
                Dim rs As New ADODB.Recordset
                Try
                    ' This query is used only to learn whether control_servicios already has at
                    ' least one row.
                    rs.Open("select busca_falla_retardo_cierres from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        ' The statement has no WHERE clause, so every row in control_servicios
                        ' gets the flag.
                        Call dbs.Execute("update control_servicios set busca_falla_retardo_cierres ='True'")
                    Else
                        ' Reached only when control_servicios has no rows, to create the first one
                        ' with the flag set.
                        Call dbs.Execute("insert into control_servicios(busca_falla_retardo_cierres) value ('True')")
                    End If
                    rs.Close()

                Catch ex As Exception
                    ' A failure while writing the flag is neither logged nor fatal; the loop goes
                    ' on to the next pass. The recordset is closed only if its State shows it is
                    ' still open.
                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                End Try

            Loop
        Catch ex As Exception
            ' Reached only from failures outside the per-row and flag guards, such as the horario
            ' Open or Close. When this handler finishes, the Sub returns and polling stops until
            ' something calls it again.
            Try
                ' b_horario can already be Nothing here if the failure came after it was released
                ' at the end of a pass.
                If Not b_horario Is Nothing Then
                    If b_horario.State > 0 Then
                        b_horario.Close()
                    End If
                    b_horario = Nothing
                End If
            Catch ex2 As Exception
                Err.Clear()
            End Try

            Try
                ' The second argument names the service, module and routine so the log entry shows
                ' where the error came from. A failure in logging itself is swallowed.
                Call errors_log(ex.Message, "Servicio Control - control - busca_falla_retardo_cierres")
            Catch ex2 As Exception
                Err.Clear()
            End Try

            ' Leaves no pending VB error state behind once the routine returns.
            Err.Clear()
        End Try
    End Sub

End Module
