' Handles incoming call-ID (telephone detection) events for an account. event_call finds the
' account's station, turns the partition into a three-digit code and checks whether the account is
' in deshabilitada. Disabled accounts are handed to cuenta_desh on a new thread, which writes a
' history record and may reset the account's autotest timer fields. Other events go to
' temp_dat_id_m8 or straight to hist_dat_id_m8, depending on whether the station has a
' deshabilita_est row. All of this shares the module-level dbs connection, the idioma setting that
' picks English or Spanish labels, and the thread_evento_m8 field; val_cuenta_rpt is a separate
' membership test over seven codes.
Imports System.Threading
Imports Microsoft.VisualBasic.DateAndTime

Partial Module Module2_8

    ''' <summary>
    ''' Takes Object() because Thread.Start passes a single argument. The array built by event_call
    ''' holds, by index: 0 account, 1 three-digit partition, 2 event code, 3 user/zone, 4 channel, 5
    ''' receptor, 6 line.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m8() As Object)

        ' Despite its name, fecha_ret_m8 (index 2) holds the event code, and it is logged below as
        ' "codigo".
        Dim cuenta_get_desh_m8 = array_desh_m8(0)
        Dim particion_get_desh_m8 = array_desh_m8(1)
        Dim fecha_ret_m8 = array_desh_m8(2)
        Dim hora_ret_m8 = array_desh_m8(3)
        Dim zona_ret_m8 = array_desh_m8(4)
        Dim receptor_desh_m8 = array_desh_m8(5)
        Dim linea_desh_m8 = array_desh_m8(6)

        Dim rs_dat_desh_m8 As New ADODB.Recordset
        Dim rs_test_desh_m8 As New ADODB.Recordset

        ' The two inner Try blocks are independent, so a failure in the particiones lookup is
        ' logged and the autotest update still runs.
        Try

            Try

                ' Single quotes are doubled so the values stay inside the SQL literals.
                rs_dat_desh_m8.Open("select * from particiones where cuenta_mst = '" & Replace(cuenta_get_desh_m8, "'", "''") & "' and num_part = '" & Replace(particion_get_desh_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' A matching partition supplies the account and partition names for the record;
                ' with no match, "NO FOUND" or "NO ENCONTRADO" fills those two slots instead.
                If rs_dat_desh_m8.EOF = False Then

                    If idioma = "English" Then

                        ' History layout, 14 slots: account, partition, code, description, type
                        ' "9", second description, account name, partition name, local time as
                        ' 24-hour HH:mm:ss, date as dd/MM/yyyy, dispatcher label, receptor, line,
                        ' and a trailing Nothing.
                        Dim ingles_m8() As String = {cuenta_get_desh_m8, particion_get_desh_m8, fecha_ret_m8, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_dat_desh_m8.Fields("nom_cuenta").Value.ToString, rs_dat_desh_m8.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m8, linea_desh_m8, Nothing}

                        hist_dat_id_m8(ingles_m8)

                    Else
                        Dim español_m8() As String = {cuenta_get_desh_m8, particion_get_desh_m8, fecha_ret_m8, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_dat_desh_m8.Fields("nom_cuenta").Value.ToString, rs_dat_desh_m8.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m8, linea_desh_m8, Nothing}

                        hist_dat_id_m8(español_m8)

                    End If

                Else

                    If idioma = "English" Then

                        Dim ingles_m8() As String = {cuenta_get_desh_m8, particion_get_desh_m8, fecha_ret_m8, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m8, linea_desh_m8, Nothing}

                        hist_dat_id_m8(ingles_m8)
                    Else
                        Dim español_m8() As String = {cuenta_get_desh_m8, particion_get_desh_m8, fecha_ret_m8, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m8, linea_desh_m8, Nothing}

                        hist_dat_id_m8(español_m8)

                    End If

                End If

                ' Setting the recordset to Nothing after closing makes the outer Catch skip it, so
                ' an already closed recordset is not touched again.
                rs_dat_desh_m8.Close()
                rs_dat_desh_m8 = Nothing

            Catch ex As Exception

                Err.Clear()
                ' State 0 is adStateClosed, so only a recordset that actually opened is closed
                ' here.
                If rs_dat_desh_m8 IsNot Nothing AndAlso rs_dat_desh_m8.State > 0 Then rs_dat_desh_m8.Close()

                errors_log(ex.Message, "Servicio Eventos - Module2.8 - particiones cuenta_desh -  " & cuenta_get_desh_m8 & " num_part: " & particion_get_desh_m8 & " codigo: " & fecha_ret_m8)
                eventlog_control.WriteEntry("Module2.8 - particiones cuenta_desh " & fecha_ret_m8)

            End Try

            Try

                rs_test_desh_m8.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_get_desh_m8, "'", "''") & "' and num_part = '" & Replace(particion_get_desh_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_test_desh_m8.EOF = False Then

                    ' The reset runs only when sincronico is non-null and its text form is
                    ' "False". Null or "True" rows are left unchanged.
                    If IsDBNull(rs_test_desh_m8.Fields("sincronico").Value) = False Then

                        If rs_test_desh_m8.Fields("sincronico").Value.ToString = "False" Then

                            ' Sets temp1 to '0' and restarts hor_ini and fecha from the current
                            ' local clock. For example, at 14:05:09 hor_ini becomes '14:05:09'.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_get_desh_m8, "'", "''") & "' and num_part = '" & Replace(particion_get_desh_m8, "'", "''") & "'")

                        End If

                    End If

                End If

                rs_test_desh_m8.Close()
                rs_test_desh_m8 = Nothing

            Catch ex As Exception

                Err.Clear()
                If rs_test_desh_m8 IsNot Nothing AndAlso rs_test_desh_m8.State > 0 Then rs_test_desh_m8.Close()

                errors_log(ex.Message, "Servicio Eventos - Module2.8 - autotest cuenta_desh -  " & cuenta_get_desh_m8 & " num_part: " & particion_get_desh_m8 & " codigo: " & fecha_ret_m8)
                eventlog_control.WriteEntry("Module2.8 - autotest cuenta_desh " & fecha_ret_m8)

            End Try

        Catch ex As Exception

            ' Reached only by errors outside both inner handlers. It releases whichever recordsets
            ' are still held and logs under the plain "cuenta_desh" label.
            Err.Clear()

            If rs_dat_desh_m8 Is Nothing = False Then

                If rs_dat_desh_m8.State > 0 Then

                    rs_dat_desh_m8.Close()

                End If

                rs_dat_desh_m8 = Nothing

            End If

            If rs_test_desh_m8 Is Nothing = False Then

                If rs_test_desh_m8.State > 0 Then

                    rs_test_desh_m8.Close()

                End If

                rs_test_desh_m8 = Nothing

            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.8 - cuenta_desh -  " & cuenta_get_desh_m8 & " num_part: " & particion_get_desh_m8 & " codigo: " & fecha_ret_m8)

            eventlog_control.WriteEntry("Module2.8 - cuenta_desh " & fecha_ret_m8)

        End Try

    End Sub

    ''' <summary>
    ''' Every path yields False: Return 0 converts to False, and the other paths, including the
    ''' Catch, end without a Return.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        Dim rs_desh_est_m8 As New ADODB.Recordset
        Dim numero_est_m8 As String
        Dim num_part_m8 As Integer
        Dim rs_dat_evt_call0 As New ADODB.Recordset
        Dim rs_des_m8 As New ADODB.Recordset
        Dim rs_dia_evt_m8 As ADODB.RecordsetClass = Nothing
        Dim rs_dia_evt_call0 As ADODB.RecordsetClass = Nothing

        Try

            ' The station number is kept only when the cliente row has a non-empty estacion and an
            ' estaciones row with that number exists; otherwise numero_est_m8 is "0". Using And
            ' rather than AndAlso is harmless here because DBNull.ToString returns an empty
            ' string.
            rs_desh_est_m8.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_desh_est_m8.EOF = False Then

                If IsDBNull(rs_desh_est_m8.Fields("estacion").Value) = False And rs_desh_est_m8.Fields("estacion").Value.ToString <> "" Then

                    Dim rs_estacion As New ADODB.RecordsetClass

                    ' estacion is concatenated without quotes, so numero is compared as a number
                    ' here. The later deshabilita_est queries quote it.
                    rs_estacion.Open("select * from estaciones where numero = " & rs_desh_est_m8.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_estacion.EOF = True Then

                        numero_est_m8 = "0"

                    Else

                        numero_est_m8 = rs_desh_est_m8.Fields("estacion").Value.ToString

                    End If

                    rs_estacion.Close()


                Else

                    numero_est_m8 = "0"

                End If


            Else

                numero_est_m8 = "0"

            End If

            rs_desh_est_m8.Close()

            ' A partition text that CInt cannot convert throws into the Catch, so the event is
            ' only logged and never recorded.
            num_part_m8 = CInt(num_part_evt_call0)

            ' Comparing an Integer with Nothing tests for 0, so partition "0" or "000" becomes 1
            ' and is formatted below as "001".
            If num_part_m8 = Nothing Then

                num_part_m8 = 1

            End If

            ' Zero-padded to three digits, so "3" becomes "003" and "12" "012". This is the
            ' num_part value matched in particiones, here and in cuenta_desh.
            num_part_evt_call0 = Format(num_part_m8, "000")

            ' Disabled status is checked by account alone. Any partition of an account listed in
            ' deshabilitada is diverted to cuenta_desh.
            rs_des_m8.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_des_m8.EOF = False Then

                ' Same order that cuenta_desh reads by index. The trailing Nothing at index 7 is
                ' never read there.
                Dim rt_desh_m8() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}

                ' The new thread is stored in the shared module field, replacing any earlier one.
                ' event_call returns without waiting for it to finish.
                thread_evento_m8 = New Thread(AddressOf cuenta_desh)
                thread_evento_m8.Start(rt_desh_m8)

                rs_des_m8.Close()

                Return 0

            End If

            rs_des_m8.Close()

            ' num_part_evt_call0 is the formatted number at this point, so it matches particiones
            ' rows stored as three digits.
            rs_dat_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Without a partition row the event uses type "3" with not-found placeholders. The
            ' Else branch uses type "8" with the partition's account and partition names.
            If rs_dat_evt_call0.EOF = True Then

                rs_dia_evt_call0 = New ADODB.RecordsetClass

                ' A station with no deshabilita_est row, including station "0" when none matched,
                ' sends the event to temp_dat_id_m8. A station with a row writes it directly to
                ' history with the "No Procedure Selected" dispatcher text.
                rs_dia_evt_call0.Open("select * from deshabilita_est where numero = '" & numero_est_m8 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_dia_evt_call0.EOF = True Then

                    If idioma = "English" Then

                        ' Fifteen-slot layout: account, account name, partition name, description,
                        ' type, code with channel such as "5551234 - (2)", "CALL ID - " plus code,
                        ' partition number, station, two blanks, receptor, line, a blank, and
                        ' Nothing.
                        temp_dat_id_m8({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, numero_est_m8, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                    Else

                        temp_dat_id_m8({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, numero_est_m8, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                    End If

                Else

                    If idioma = "English" Then

                        ' Uses the history layout shared with cuenta_desh, with the code in slot 3
                        ' and "CALL ID - " plus the code as the second description.
                        Dim metodo_ing_m8 = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing}

                        hist_dat_id_m8(metodo_ing_m8)

                    Else

                        Dim metodo_esp_m8 = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing}

                        hist_dat_id_m8(metodo_esp_m8)

                    End If

                End If

                rs_dia_evt_call0.Close()

            Else

                rs_dia_evt_m8 = New ADODB.RecordsetClass

                rs_dia_evt_m8.Open("select * from deshabilita_est where numero = '" & numero_est_m8 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_dia_evt_m8.EOF = True Then

                    If idioma = "English" Then

                        ' Same as the not-found temp record, but with type "8" and the account and
                        ' partition names read from the particiones row.
                        temp_dat_id_m8({cuenta_evt_call0, rs_dat_evt_call0.Fields("nom_cuenta").Value.ToString, rs_dat_evt_call0.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, numero_est_m8, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                    Else

                        temp_dat_id_m8({cuenta_evt_call0, rs_dat_evt_call0.Fields("nom_cuenta").Value.ToString, rs_dat_evt_call0.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, numero_est_m8, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                    End If

                Else

                    If idioma = "English" Then

                        Dim metodo_ing_m8 = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rs_dat_evt_call0.Fields("nom_cuenta").Value.ToString, rs_dat_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing}

                        hist_dat_id_m8(metodo_ing_m8)

                    Else

                        Dim metodo_esp_m8 = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rs_dat_evt_call0.Fields("nom_cuenta").Value.ToString, rs_dat_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing}

                        hist_dat_id_m8(metodo_esp_m8)

                    End If

                End If

                rs_dia_evt_m8.Close()

            End If

            rs_dat_evt_call0.Close()

        Catch ex As Exception

            Err.Clear()
            ' These two recordsets are created only inside their branches, so they may still be
            ' Nothing when an error occurs.
            If rs_dia_evt_m8 IsNot Nothing AndAlso rs_dia_evt_m8.State > 0 Then rs_dia_evt_m8.Close()
            If rs_dia_evt_call0 IsNot Nothing AndAlso rs_dia_evt_call0.State > 0 Then rs_dia_evt_call0.Close()

            If rs_des_m8 Is Nothing = False Then

                If rs_des_m8.State > 0 Then

                    rs_des_m8.Close()

                End If

                rs_des_m8 = Nothing

            End If

            If rs_dat_evt_call0 Is Nothing = False Then

                If rs_dat_evt_call0.State > 0 Then

                    rs_dat_evt_call0.Close()

                End If

                rs_dat_evt_call0 = Nothing

            End If

            If rs_desh_est_m8 Is Nothing = False Then

                If rs_desh_est_m8.State > 0 Then

                    rs_desh_est_m8.Close()

                End If

                rs_desh_est_m8 = Nothing

            End If

            ' Unlike cuenta_desh, this handler writes only to errors_log and adds no
            ' eventlog_control entry.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)

        End Try


    End Function

    ''' <summary>
    ''' Returns True only when the text equals one of seven fixed four-letter codes, and False for
    ''' any other text. Nothing compares as an empty string, so it also gives False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m8 As String) As Boolean

        Try

            If text_m8 = "ATNR" Then

                Return True

            ElseIf text_m8 = "APNR" Then

                Return True

            ElseIf text_m8 = "CINR" Then

                Return True

            ElseIf text_m8 = "TIEX" Then

                Return True

            ElseIf text_m8 = "CINB" Then

                Return True

            ElseIf text_m8 = "INOP" Then

                Return True

            ElseIf text_m8 = "CIOP" Then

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
