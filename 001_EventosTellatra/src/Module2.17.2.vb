' Processes incoming call-ID events against the account database held in `dbs`. `event_call` first
' resolves the account's station and normalizes the partition number. If the account appears in
' `deshabilitada`, it hands the event to `cuenta_desh` on a new thread. Otherwise it sends a
' record to `temp_dat_id_m0` or `hist_dat_id_m0`, depending on whether the partition exists and
' whether the station is listed in `deshabilita_est`. `cuenta_desh` writes a disabled-account
' history entry and, for non-synchronous autotest rows, restarts their timer fields. The
' module-level `idioma` selects English text when it equals "English" and Spanish otherwise.
' Errors are written through `errors_log` and never rethrown.
Imports ADODB

Partial Module Module2


    ''' <summary>
    ''' Thread entry point started by `event_call`. It receives that method's array as `Object()`,
    ''' and reads slots 0 to 6 in order: account, partition, code, zone, channel, receiver and line.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m0 As Object())
        Dim cuenta_evt_0 = array_desh_m0(0)
        Dim num_part_evt_0 = array_desh_m0(1)
        Dim codigo_evt_0 = array_desh_m0(2)

        Dim tiempo_code_0 = array_desh_m0(3)
        Dim canal_code_0 = array_desh_m0(4)

        Dim receptor_code_0 = array_desh_m0(5)
        Dim linea_code_0 = array_desh_m0(6)

        Dim recordset_dat_id_m0 As New ADODB.Recordset
        Dim recordset_m0 As New ADODB.Recordset

        ' Two independent inner Try blocks sit inside this one. A failure in the partition lookup
        ' is logged on its own, and the autotest reset below still runs.
        Try

            Try

                ' Single quotes in the account are doubled before it is put in the SQL. The
                ' partition is inserted as given; from `event_call` it is already a zero-padded
                ' string such as "001".
                recordset_dat_id_m0.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cuenta_evt_0), "'", "''") & "' and num_part = '" & num_part_evt_0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' A found partition row supplies the account name and partition name for the
                ' history entry. Without a row, "NO FOUND" / "NO ENCONTRADO" placeholders are used
                ' instead.
                If recordset_dat_id_m0.EOF = False Then

                    If idioma = "English" Then
                        ' Category "9" marks the disabled-account entry.
                        ' `Now.ToUniversalTime.ToLocalTime` yields local time, formatted as
                        ' HH:mm:ss and dd/MM/yyyy. A trailing Nothing closes the 14-item array
                        ' passed to `hist_dat_id_m0`.
                        hist_dat_id_m0({cuenta_evt_0, num_part_evt_0, codigo_evt_0, "ACCOUNT DISABLED", "9",
                                   "ACCOUNT DISABLED",
                                   recordset_dat_id_m0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_m0.Fields("particion").Value.ToString,
                                    Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                    Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System",
                                    receptor_code_0, linea_code_0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_evt_0, num_part_evt_0, codigo_evt_0, "CUENTA DESHABILITADA", "9",
                                   "CUENTA DESHABILITADA",
                                   recordset_dat_id_m0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_m0.Fields("particion").Value.ToString,
                                    Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                    Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema",
                                    receptor_code_0, linea_code_0, Nothing})
                    End If
                Else

                    If idioma = "English" Then
                        hist_dat_id_m0({cuenta_evt_0, num_part_evt_0, codigo_evt_0, "ACCOUNT DISABLED", "9",
                                   "ACCOUNT DISABLED",
                                   "NO FOUND", "NO FOUND",
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System",
                                   receptor_code_0, linea_code_0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_evt_0, num_part_evt_0, codigo_evt_0, "CUENTA DESHABILITADA", "9",
                                   "CUENTA DESHABILITADA",
                                   "NO ENCONTRADO", "NO ENCONTRADO",
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema",
                                   receptor_code_0, linea_code_0, Nothing})
                    End If
                End If
                ' The recordset is set to Nothing right after closing. This lets the Catch skip
                ' it, since it only closes a recordset that is still non-null and open, i.e. one
                ' that failed between Open and Close.
                recordset_dat_id_m0.Close()
                recordset_dat_id_m0 = Nothing
            Catch ex As Exception
                Err.Clear()
                If recordset_dat_id_m0 IsNot Nothing AndAlso recordset_dat_id_m0.State > ADODB.ObjectStateEnum.adStateClosed Then recordset_dat_id_m0.Close()
                ' The log context carries account, partition and code so that a failed lookup can
                ' be matched to its event.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - particiones cuenta_desh -  " & cuenta_evt_0 & " num_part: " & num_part_evt_0 & " codigo: " & codigo_evt_0)
                eventlog_control.WriteEntry("Module2.0 - particiones cuenta_desh " & codigo_evt_0)
            End Try

            Try
                ' Looks up the autotest row for the same account and partition. It is read-only;
                ' any change is made by the separate `dbs.Execute` below.
                recordset_m0.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cuenta_evt_0), "'", "''") & "' and num_part = '" & num_part_evt_0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If recordset_m0.EOF = False Then

                    ' A NULL `sincronico` leaves the row untouched. So does any value whose text
                    ' is not exactly "False", such as "True".
                    If Not IsDBNull(recordset_m0.Fields("sincronico").Value) Then

                        If recordset_m0.Fields("sincronico").Value.ToString = "False" Then
                            ' For a non-synchronous row, `temp1` is reset to '0` and
                            ' `hor_ini`/`fecha` are set to the current local time and date. These
                            ' use the same formats as the history entry, e.g. "14:05:09" and
                            ' "03/02/2024".
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" &
                                  Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" &
                                  Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") &
                                  "' where cuenta_mst = '" & Replace(CStr(cuenta_evt_0), "'", "''") & "' and num_part = '" & num_part_evt_0 & "'")
                        End If

                    End If

                End If
                recordset_m0.Close()
                recordset_m0 = Nothing
            Catch ex As Exception
                Err.Clear()
                If recordset_m0 IsNot Nothing AndAlso recordset_m0.State > ADODB.ObjectStateEnum.adStateClosed Then recordset_m0.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - autotest cuenta_desh -  " & cuenta_evt_0 & " num_part: " & num_part_evt_0 & " codigo: " & codigo_evt_0)
                eventlog_control.WriteEntry("Module2.0 - autotest cuenta_desh " & codigo_evt_0)
            End Try

        Catch ex As Exception
            ' Catches whatever escapes the inner handlers. It closes and releases both recordsets
            ' if they are still open, then logs under a generic `cuenta_desh` context.
            Err.Clear()
            If recordset_dat_id_m0 IsNot Nothing Then
                If recordset_dat_id_m0.State > ADODB.ObjectStateEnum.adStateClosed Then
                    recordset_dat_id_m0.Close()
                End If
                recordset_dat_id_m0 = Nothing
            End If
            If recordset_m0 IsNot Nothing Then
                If recordset_m0.State > ADODB.ObjectStateEnum.adStateClosed Then
                    recordset_m0.Close()
                End If
                recordset_m0 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.0 - cuenta_desh -  " & cuenta_evt_0 & " num_part: " & num_part_evt_0 & " codigo: " & codigo_evt_0)
            eventlog_control.WriteEntry("Module2.0 - cuenta_desh " & codigo_evt_0)
        End Try
    End Sub

    ''' <summary>
    ''' Always returns False: both exits and the Catch path end in `Return False`. Callers therefore
    ''' cannot tell which of the routes below was taken from the result.
    ''' </summary>
    Private Function event_call(cuenta_evt_call0 As String, num_part_evt_call0 As String, codigo_evt_call0 As String, us_zn_evt_call0 As String, canal_evt_call0 As String, receptor_evt_call0 As String, linea_evt_call0 As String) As Boolean
        Dim recordset_auto_call0 As New ADODB.Recordset
        Dim recordset_call_id0 As New ADODB.Recordset
        Dim recordset_dat_id_call0 As New ADODB.Recordset
        Dim recordset_estacion0 As ADODB.RecordsetClass = Nothing
        Dim recordset_est_desh_m0 As ADODB.RecordsetClass = Nothing

        Dim est_cuenta_call0 As String

        Dim particion_num_auto_call0 As Integer

        Try

            ' The station number is kept only when the `cliente` row has a non-empty `estacion`
            ' that also exists in `estaciones`. In every other case `est_cuenta_call0` becomes
            ' "0".
            recordset_auto_call0.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If recordset_auto_call0.EOF = False Then
                ' `And` evaluates both sides. A NULL `estacion` still reaches `.ToString`, which
                ' yields an empty string for DBNull rather than throwing.
                If Not IsDBNull(recordset_auto_call0.Fields("estacion").Value) And recordset_auto_call0.Fields("estacion").Value.ToString <> "" Then
                    recordset_estacion0 = New ADODB.RecordsetClass
                    ' `estacion` is concatenated without quotes, so `estaciones.numero` is
                    ' compared as a number.
                    recordset_estacion0.Open("select * from estaciones where numero = " & recordset_auto_call0.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If recordset_estacion0.EOF Then
                        est_cuenta_call0 = "0"
                    Else
                        est_cuenta_call0 = recordset_auto_call0.Fields("estacion").Value.ToString
                    End If
                    recordset_estacion0.Close()
                Else
                    est_cuenta_call0 = "0"
                End If
            Else
                est_cuenta_call0 = "0"
            End If
            recordset_auto_call0.Close()

            ' A non-numeric partition makes `CInt` throw. The Catch below then logs the event, and
            ' nothing is sent to either store.
            particion_num_auto_call0 = CInt(num_part_evt_call0)

            ' Partition 0 is treated as partition 1, so "0" becomes "001" after formatting.
            If particion_num_auto_call0 = 0 Then
                particion_num_auto_call0 = 1
            End If

            ' Pads to three digits: "7" becomes "007" and "12" becomes "012". Values of 1000 or
            ' more keep all their digits, e.g. "1234". This padded form is what every later query
            ' and record uses.
            num_part_evt_call0 = Format(particion_num_auto_call0, "000")

            ' Any row in `deshabilitada` for the account diverts the event to `cuenta_desh`. For
            ' that account, the partition and station checks below are skipped.
            recordset_call_id0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If recordset_call_id0.EOF = False Then

                ' Eight slots (0 to 7) are allocated. `cuenta_desh` reads only 0 to 6, and slot 7
                ' stays Nothing.
                Dim array_desh_m0(7) As String

                array_desh_m0(0) = cuenta_evt_call0
                array_desh_m0(1) = num_part_evt_call0
                array_desh_m0(2) = codigo_evt_call0
                array_desh_m0(3) = us_zn_evt_call0
                array_desh_m0(4) = canal_evt_call0
                array_desh_m0(5) = receptor_evt_call0
                array_desh_m0(6) = linea_evt_call0

                ' `thread_evento_m0` is a shared module field, overwritten on every
                ' disabled-account event. The thread is not joined, so this method returns while
                ' `cuenta_desh` may still be running.
                thread_evento_m0 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m0.Start(array_desh_m0)

                recordset_call_id0.Close()
                Return False
            End If
            recordset_call_id0.Close()

            ' Fetches the partition's display names using the normalized three-digit partition
            ' number.
            recordset_dat_id_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Four routes follow. The partition is missing (category "3") or present (category
            ' "8"), and the station is absent from or listed in `deshabilita_est`. Absent stations
            ' go to `temp_dat_id_m0`; listed stations go straight to `hist_dat_id_m0` with a "No
            ' Procedure Selected Event" label.
            If recordset_dat_id_call0.EOF Then
                recordset_est_desh_m0 = New ADODB.RecordsetClass
                ' The station is quoted here as text. Because station-less accounts carry "0", a
                ' `deshabilita_est` row numbered '0' would send all of them down the history
                ' route.
                recordset_est_desh_m0.Open("select * from deshabilita_est where numero = '" & est_cuenta_call0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If recordset_est_desh_m0.EOF Then

                    If idioma = "English" Then
                        ' The sixth item joins code and channel. For example, code "X" on channel
                        ' "2" gives "X - (2)". The station number and receiver/line also travel in
                        ' this 15-item array.
                        temp_dat_id_m0({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_cuenta_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m0({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_cuenta_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If

                Else

                    If idioma = "English" Then
                        ' Unlike the `temp_dat_id_m0` branch, this entry is stamped with the
                        ' current local time and date. It omits the channel and station.
                        hist_dat_id_m0({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3",
                                   "CALL ID - " & codigo_evt_call0,
                                   "NO FOUND", "NO FOUND",
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                   receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3",
                                   "CALL ID - " & codigo_evt_call0,
                                   "NO ENCONTRADO", "NO ENCONTRADO",
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                   receptor_evt_call0, linea_evt_call0, Nothing})
                    End If

                End If

                ' Closed in both inner branches before leaving the missing-partition route.
                recordset_est_desh_m0.Close()

            Else

                ' Same station check as the missing-partition route, but the records now carry the
                ' partition row's account and partition names.
                recordset_est_desh_m0 = New ADODB.RecordsetClass
                recordset_est_desh_m0.Open("select * from deshabilita_est where numero = '" & est_cuenta_call0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If recordset_est_desh_m0.EOF Then

                    If idioma = "English" Then
                        ' Category "8" distinguishes a known partition from the "3" used when the
                        ' partition row is missing.
                        temp_dat_id_m0({cuenta_evt_call0, recordset_dat_id_call0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_call0.Fields("particion").Value.ToString,
                                   "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")",
                                   "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_cuenta_call0,
                                   "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m0({cuenta_evt_call0, recordset_dat_id_call0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_call0.Fields("particion").Value.ToString,
                                   "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")",
                                   "CALL ID - " & codigo_evt_call0, num_part_evt_call0, est_cuenta_call0,
                                   "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If

                Else

                    If idioma = "English" Then
                        hist_dat_id_m0({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8",
                                   "CALL ID - " & codigo_evt_call0,
                                   recordset_dat_id_call0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_call0.Fields("particion").Value.ToString,
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event",
                                   receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id_m0({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8",
                                   "CALL ID - " & codigo_evt_call0,
                                   recordset_dat_id_call0.Fields("nom_cuenta").Value.ToString, recordset_dat_id_call0.Fields("particion").Value.ToString,
                                   Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                   Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                   receptor_evt_call0, linea_evt_call0, Nothing})
                    End If

                End If

                recordset_est_desh_m0.Close()


            End If
            ' Reached only on the non-disabled path; the disabled path closed its own recordset
            ' before returning early.
            recordset_dat_id_call0.Close()

        Catch ex As Exception
            ' Closes and releases every recordset left open at the point of failure. The station
            ' and `deshabilita_est` recordsets are only created conditionally, hence the null
            ' checks.
            Err.Clear()
            If recordset_estacion0 IsNot Nothing AndAlso recordset_estacion0.State > ADODB.ObjectStateEnum.adStateClosed Then recordset_estacion0.Close()
            If recordset_est_desh_m0 IsNot Nothing AndAlso recordset_est_desh_m0.State > ADODB.ObjectStateEnum.adStateClosed Then recordset_est_desh_m0.Close()
            If recordset_call_id0 IsNot Nothing Then
                If recordset_call_id0.State > ADODB.ObjectStateEnum.adStateClosed Then
                    recordset_call_id0.Close()
                End If
                recordset_call_id0 = Nothing
            End If
            If recordset_dat_id_call0 IsNot Nothing Then
                If recordset_dat_id_call0.State > ADODB.ObjectStateEnum.adStateClosed Then
                    recordset_dat_id_call0.Close()
                End If
                recordset_dat_id_call0 = Nothing
            End If
            If recordset_auto_call0 IsNot Nothing Then
                If recordset_auto_call0.State > ADODB.ObjectStateEnum.adStateClosed Then
                    recordset_auto_call0.Close()
                End If
                recordset_auto_call0 = Nothing
            End If

            ' By this point `num_part_evt_call0` may already hold the padded form, e.g. "001"
            ' rather than "0".
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match against seven fixed four-letter codes. Any other text, including
    ''' lower-case variants, returns False.
    ''' </summary>
    Private Function val_cuenta_rpt(text_m0 As String) As Boolean
        Try

            ' A Nothing argument compares as an empty string in VB, so it falls through to False
            ' instead of throwing.
            If text_m0 = "ATNR" Then
                Return True
            ElseIf text_m0 = "APNR" Then
                Return True
            ElseIf text_m0 = "CINR" Then
                Return True
            ElseIf text_m0 = "TIEX" Then
                Return True
            ElseIf text_m0 = "CINB" Then
                Return True
            ElseIf text_m0 = "INOP" Then
                Return True
            ElseIf text_m0 = "CIOP" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Err.Clear()
            Return False
        End Try

    End Function

End Module
