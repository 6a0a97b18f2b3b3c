Imports System.ServiceProcess
Imports System.Threading
Imports System.Data.Odbc

Partial Module Module2_7

    ''' <summary>
    ''' Shared by every call of event_call. Each disabled-account event overwrites it with a fresh
    ''' thread, and nothing here joins or waits for earlier threads, so it only ever references the
    ''' most recent one.
    ''' </summary>
    Private thread_evento_m7 As Thread

    ''' <summary>
    ''' Runs on its own thread, started by event_call with its args array. Writes one history entry
    ''' for the disabled account, using the partition names when the partition row exists, then
    ''' restarts the account's self-test timer. Each stage has its own Try, so a failing partition
    ''' lookup still lets the autotest reset run.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m7() As Object)

        ' Positions follow the array event_call builds: 0 account, 1 zero-padded partition, 2
        ' caller code, 3 us_zn, 4 canal, 5 receptor, 6 linea. So the local canal holds the
        ' receptor value, Abonado takes us_zn and Zona takes canal.
        Dim Cuenta As Object = array_desh_m7(0)
        Dim Num_part As Object = array_desh_m7(1)
        Dim Codigo As Object = array_desh_m7(2)
        Dim Abonado As Object = array_desh_m7(3)
        Dim Zona As Object = array_desh_m7(4)
        Dim canal As Object = array_desh_m7(5)
        Dim Linea As Object = array_desh_m7(6)

        Dim rs_def_m7 As New ADODB.Recordset
        Dim autotest_cta_desh_m7 As New ADODB.Recordset
        Try

            Try

                '----LLENAR ARRAY TEMP ----
                rs_def_m7.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(Cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(Num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_def_m7.EOF = False Then


                    ' Only the exact text "English" selects English wording; any other idioma
                    ' value gets the Spanish texts.
                    If idioma = "English" Then


                        ' Fourteen-slot history record: account, partition, code, description,
                        ' "9", description again, account name, partition name, time, date,
                        ' dispatcher text, canal, linea and a trailing Nothing. Converting Now to
                        ' UTC and back yields local time, so both stamps are local wall-clock
                        ' values, with the date day-first.
                        Dim args() As String = {Cuenta, Num_part, Codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_def_m7.Fields("nom_cuenta").Value.ToString, rs_def_m7.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", canal, Linea, Nothing}
                        hist_dat_id(args)

                    Else

                        Dim args() As String = {Cuenta, Num_part, Codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_def_m7.Fields("nom_cuenta").Value.ToString, rs_def_m7.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", canal, Linea, Nothing}
                        hist_dat_id(args)

                    End If


                Else


                    ' With no partition row the entry is still written, with the not-found text in
                    ' both name slots, so a missing partition does not stop the disabled account
                    ' from being logged.
                    If idioma = "English" Then


                        Dim args() As String = {Cuenta, Num_part, Codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", canal, Linea, Nothing}
                        hist_dat_id(args)

                    Else

                        Dim args() As String = {Cuenta, Num_part, Codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", canal, Linea, Nothing}
                        hist_dat_id(args)

                    End If

                End If


                rs_def_m7.Close()
                rs_def_m7 = Nothing

            Catch ex As Exception

                ' The failure goes to both the error log and the Windows event log, and execution
                ' then continues with the autotest step below.
                Err.Clear()
                If rs_def_m7 IsNot Nothing AndAlso rs_def_m7.State > 0 Then rs_def_m7.Close()

                errors_log(ex.Message, "Servicio Eventos - Module2.7 - particiones cuenta_desh -  " & Cuenta & " num_part: " & Num_part & " codigo: " & Codigo)
                eventlog_control.WriteEntry("Module2.7 - particiones cuenta_desh " & Codigo)

            End Try

            Try

                ' Uses the same account and partition keys as the partition lookup, so the padded
                ' partition text from event_call has to match the stored num_part.
                autotest_cta_desh_m7.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(Cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(Num_part), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' The reset happens only when an autotest row exists, its sincronico column is not
                ' null and reads as the text "False". Rows whose sincronico is null or any other
                ' value are left untouched. AndAlso stops before any field is read when the
                ' recordset is at EOF.
                If autotest_cta_desh_m7.EOF = False AndAlso IsDBNull(autotest_cta_desh_m7.Fields("sincronico").Value) = False AndAlso autotest_cta_desh_m7.Fields("sincronico").Value.ToString = "False" Then

                    ' Sets temp1 to '0' and restamps hor_ini and fecha with the current local time
                    ' and date, so the self-test timer counts from this event. For example, a call
                    ' handled at 14:05:09 leaves hor_ini as '14:05:09'.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(Cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(Num_part), "'", "''") & "'")

                End If

                autotest_cta_desh_m7.Close()
                autotest_cta_desh_m7 = Nothing

            Catch ex As Exception

                Err.Clear()
                If autotest_cta_desh_m7 IsNot Nothing AndAlso autotest_cta_desh_m7.State > 0 Then autotest_cta_desh_m7.Close()

                errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest cuenta_desh -  " & Cuenta & " num_part: " & Num_part & " codigo: " & Codigo)
                eventlog_control.WriteEntry("Module2.7 - autotest cuenta_desh " & Codigo)

            End Try

        Catch ex As Exception

            ' Catches what escapes the inner handlers, such as a failure inside their own logging
            ' calls. A State above zero means open, so only open recordsets are closed before the
            ' references are dropped.
            Err.Clear()

            If rs_def_m7 Is Nothing = False Then

                If rs_def_m7.State > 0 Then


                    rs_def_m7.Close()

                End If

                rs_def_m7 = Nothing

            End If

            If autotest_cta_desh_m7 Is Nothing = False Then

                If autotest_cta_desh_m7.State > 0 Then


                    autotest_cta_desh_m7.Close()

                End If

                autotest_cta_desh_m7 = Nothing

            End If


            errors_log(ex.Message, "Servicio Eventos - Module2.7 - cuenta_desh -  " & Cuenta & " num_part: " & Num_part & " codigo: " & Codigo)
            eventlog_control.WriteEntry("Module2.7 - cuenta_desh " & Codigo)

        End Try


    End Sub



    ''' <summary>
    ''' Handles a caller-ID event. It resolves the account's station, normalises the partition
    ''' number, then either hands a disabled account to cuenta_desh on a new thread or records the
    ''' call. Records go to temp_dat_id_m7 for operators unless the station appears in
    ''' deshabilita_est, in which case they are written straight to history as auto-dispatched.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        Dim estacion_call As String
        Dim num_part_int_evt_call0 As Integer
        Dim estac As ADODB.Recordset = New ADODB.RecordsetClass
        Dim deshab_part As ADODB.Recordset = New ADODB.RecordsetClass
        Dim rs_tmp_part As ADODB.Recordset = New ADODB.RecordsetClass
        Dim deshabilita_est_m7_rs As ADODB.Recordset = Nothing

        Try
            ' The station from cliente is used only if it is non-empty and a matching row exists
            ' in estaciones. A missing client, an empty station or an unknown station all give
            ' "0".
            estac.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If estac.EOF = False Then

                If (IsDBNull(estac.Fields("estacion").Value) = False) And (estac.Fields("estacion").Value.ToString <> "") Then

                    Dim estac_2 As ADODB.Recordset = New ADODB.RecordsetClass
                    ' The station value is concatenated unquoted, so estaciones.numero is compared
                    ' as a number here, while deshabilita_est later compares the station as quoted
                    ' text.
                    estac_2.Open("select * from estaciones where numero = " & estac.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If estac_2.EOF Then

                        estacion_call = "0"

                    Else

                        estacion_call = estac.Fields("estacion").Value.ToString

                    End If


                    estac_2.Close()


                Else

                    estacion_call = "0"

                End If

            Else

                estacion_call = "0"

            End If

            estac.Close()

            ' Implicit string-to-Integer conversion. Non-numeric text throws and lands in the
            ' Catch below, so the event is only logged as an error and nothing is recorded.
            num_part_int_evt_call0 = num_part_evt_call0

            ' Partition 0 is treated as partition 1.
            If num_part_int_evt_call0 = 0 Then

                num_part_int_evt_call0 = 1

            End If

            ' Zero-pads the integer to three digits: "3" gives "003", "0" gives
            ' "001" and "12" gives "012". Leading zeros are dropped by the conversion first, so
            ' "07" also gives "007".
            num_part_evt_call0 = Format(num_part_int_evt_call0, "000")

            ' The disabled check is by account only, so every partition of a listed account takes
            ' the cuenta_desh path.
            deshab_part.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If deshab_part.EOF = False Then

                Dim args() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}
                thread_evento_m7 = New Thread(AddressOf cuenta_desh)
                ' Start returns at once. cuenta_desh reads the array on the new thread while this
                ' method closes deshab_part and exits.
                thread_evento_m7.Start(args)
                deshab_part.Close()

            Else

                deshab_part.Close()

                ' Looked up with the padded partition number, so a row stored in another format
                ' counts as not found.
                rs_tmp_part.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & Replace(num_part_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_tmp_part.EOF Then

                    deshabilita_est_m7_rs = New ADODB.Recordset

                    ' A row for the station in deshabilita_est means its events go straight to
                    ' history instead of the operator queue. A station resolved to "0" is looked
                    ' up as "0".
                    deshabilita_est_m7_rs.Open("select * from deshabilita_est where numero = '" & Replace(estacion_call, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If deshabilita_est_m7_rs.EOF Then

                        If idioma = "English" Then
                            ' The queue layout differs from the history layout: account, name,
                            ' partition name, description, type "3" for an unknown partition,
                            ' "code - (canal)", "CALL ID - code", padded partition, station, two
                            ' empty slots, receptor, linea, an empty slot and Nothing. Here canal
                            ' appears only inside that text.
                            temp_dat_id_m7({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        Else
                            temp_dat_id_m7({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        End If

                    Else

                        If idioma = "English" Then


                            ' Same fourteen-slot history layout as cuenta_desh, with type "3" and
                            ' the receptor in the slot that cuenta_desh fills from its index 5.
                            Dim args() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing}
                            hist_dat_id(args)

                        Else

                            Dim args() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing}
                            hist_dat_id(args)

                        End If

                    End If

                    deshabilita_est_m7_rs.Close()

                Else

                    deshabilita_est_m7_rs = New ADODB.Recordset

                    deshabilita_est_m7_rs.Open("select * from deshabilita_est where numero = '" & Replace(estacion_call, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If deshabilita_est_m7_rs.EOF Then

                        If idioma = "English" Then

                            ' Known partition: type "8" instead of "3", with the account and
                            ' partition names taken from the particiones row.
                            temp_dat_id_m7({cuenta_evt_call0, rs_tmp_part.Fields("nom_cuenta").Value.ToString, rs_tmp_part.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                        Else

                            temp_dat_id_m7({cuenta_evt_call0, rs_tmp_part.Fields("nom_cuenta").Value.ToString, rs_tmp_part.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                        End If

                    Else


                        If idioma = "English" Then


                            Dim args() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_tmp_part.Fields("nom_cuenta").Value.ToString, rs_tmp_part.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing}
                            hist_dat_id(args)

                        Else

                            Dim args() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_tmp_part.Fields("nom_cuenta").Value.ToString, rs_tmp_part.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing}
                            hist_dat_id(args)

                        End If

                    End If

                    deshabilita_est_m7_rs.Close()

                End If

                rs_tmp_part.Close()

            End If

        Catch ex As Exception

            ' Unlike cuenta_desh, a failure here goes only to errors_log, with no event log entry.
            ' If the failure came after padding, num_part_evt_call0 in the message is already the
            ' padded value.
            Err.Clear()
            If deshabilita_est_m7_rs IsNot Nothing AndAlso deshabilita_est_m7_rs.State > 0 Then deshabilita_est_m7_rs.Close()

            If deshab_part Is Nothing = False Then

                If deshab_part.State > 0 Then


                    deshab_part.Close()

                End If

                deshab_part = Nothing

            End If

            If rs_tmp_part Is Nothing = False Then

                If rs_tmp_part.State > 0 Then


                    rs_tmp_part.Close()

                End If

                rs_tmp_part = Nothing

            End If

            If estac Is Nothing = False Then

                If estac.State > 0 Then


                    estac.Close()

                End If

                estac = Nothing

            End If


            errors_log(ex.Message, "Servicio Eventos - Module2.7 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)

        End Try

    End Function


    ''' <summary>
    ''' Returns True only for an exact match with one of seven fixed four-letter codes. Any other
    ''' text, including an empty string or Nothing, returns False. The comparisons do not throw, so
    ''' the Catch only repeats the False result.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m7 As String) As Boolean

        Try


            If text_m7 = "ATNR" Then

                Return True


            ElseIf text_m7 = "APNR" Then

                Return True


            ElseIf text_m7 = "CINR" Then

                Return True


            ElseIf text_m7 = "TIEX" Then

                Return True


            ElseIf text_m7 = "CINB" Then

                Return True

            ElseIf text_m7 = "INOP" Then

                Return True


            ElseIf text_m7 = "CIOP" Then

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
