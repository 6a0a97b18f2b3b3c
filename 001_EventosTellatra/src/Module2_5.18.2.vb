' Handles incoming call events for monitored accounts. event_call finds the account's station and
' pads the partition number to three digits. A disabled account is then handed to cuenta_desh on a
' new thread; any other call is recorded through temp_dat_id_m5 or hist_dat_id. cuenta_desh writes
' an "account disabled" history entry and resets the autotest timer fields of non-synchronous
' rows. All database work uses the shared ADODB connection dbs, with text values passed through
' txt_sql_m5 before they go inside quoted SQL literals. Labels follow the shared idioma setting:
' English when it equals "English", Spanish otherwise.
Imports System.Threading
Imports ADODB
Partial Module Module2_5
    '###########################################################################################################################################
    '#######################################################THREADS MODULO 5####################################################################
    '###########################################################################################################################################


    Private Function txt_sql_m5(ByVal valor_m5 As Object) As String
        ' CStr plus concatenation with an empty string turns Nothing into empty text. Each
        ' apostrophe is doubled so the value stays inside a single-quoted SQL literal; for example
        ' a'b becomes a''b.
        Return Replace(CStr(valor_m5) & "", "'", "''")
    End Function

    ''' <summary>
    ''' Runs on its own thread, started by event_call with an eight-item string array, of which only
    ''' positions 0 to 6 are read. The two separate inner Try blocks mean a failed partition lookup
    ''' still lets the autotest reset run, while the outer Catch closes whatever recordset is left
    ''' open.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m5 As Object())
        Dim cuenta_desh_m5 As Object
        Dim num_part_desh_m5 As Object
        Dim codigo_desh_m5 As Object
        Dim hora_desh_m5 As Object, fecha_desh_m5 As Object, us_zn_desh_m5 As Object
        Dim canal_desh_m5 As Object

        cuenta_desh_m5 = array_desh_m5(0)
        num_part_desh_m5 = array_desh_m5(1)
        codigo_desh_m5 = array_desh_m5(2)
        hora_desh_m5 = array_desh_m5(3)
        fecha_desh_m5 = array_desh_m5(4)
        ' event_call places its receiver and line values at positions 5 and 6, so those are what
        ' reach the history record below as its 12th and 13th items.
        us_zn_desh_m5 = array_desh_m5(5)
        canal_desh_m5 = array_desh_m5(6)

        Dim temp_part_m5 As New Recordset
        Dim temp_autotest_m5 As New Recordset

        Try

            Try

                ' A matching partition supplies the account and partition names for the history
                ' entry; when there is no match, placeholder text is written instead.
                temp_part_m5.Open("select * from particiones where cuenta_mst = '" & txt_sql_m5(cuenta_desh_m5) & "' and num_part = '" & txt_sql_m5(num_part_desh_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If temp_part_m5.EOF = False Then
                    If idioma = "English" Then
                        ' Code 9 marks the disabled-account event. The time is written as HH:mm:ss
                        ' and the date as dd/MM/yyyy from the local clock, the same formats used
                        ' in every history record in this module.
                        hist_dat_id({cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", temp_part_m5.Fields("nom_cuenta").Value.ToString, temp_part_m5.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", us_zn_desh_m5, canal_desh_m5, Nothing})
                    Else
                        hist_dat_id({cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", temp_part_m5.Fields("nom_cuenta").Value.ToString, temp_part_m5.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", us_zn_desh_m5, canal_desh_m5, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", us_zn_desh_m5, canal_desh_m5, Nothing})
                    Else

                        hist_dat_id({cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", us_zn_desh_m5, canal_desh_m5, Nothing})
                    End If
                End If

                ' Closing here on success means the Catch only has to deal with a recordset that
                ' failed part-way.
                temp_part_m5.Close()
                temp_part_m5 = Nothing

            Catch ex As Exception
                Err.Clear()
                ' State is nonzero only for an opened recordset, so Close is skipped when Open
                ' itself threw.
                If temp_part_m5 IsNot Nothing AndAlso temp_part_m5.State > 0 Then temp_part_m5.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - particiones cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
                eventlog_control.WriteEntry("Module2.5 - particiones cuenta_desh " & codigo_desh_m5)
            End Try

            Try

                temp_autotest_m5.Open("select * from autotest where cuenta_mst = '" & txt_sql_m5(cuenta_desh_m5) & "' and num_part = '" & txt_sql_m5(num_part_desh_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Only a row whose sincronico holds a non-null value with the text "False" is
                ' reset. A null or True value, or a missing row, leaves autotest untouched.
                If temp_autotest_m5.EOF = False Then

                    If IsDBNull(temp_autotest_m5.Fields("sincronico").Value) = False Then
                        If temp_autotest_m5.Fields("sincronico").Value.ToString() = "False" Then

                            ' Sets temp1 to '0' and restamps hor_ini and fecha with the current
                            ' local time and date, in the same formats as the history records. The
                            ' update covers every autotest row of this account and partition.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & txt_sql_m5(cuenta_desh_m5) & "' and num_part = '" & txt_sql_m5(num_part_desh_m5) & "'")

                        End If
                    End If


                End If

                temp_autotest_m5.Close()
                temp_autotest_m5 = Nothing

            Catch ex As Exception
                Err.Clear()
                If temp_autotest_m5 IsNot Nothing AndAlso temp_autotest_m5.State > 0 Then temp_autotest_m5.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
                eventlog_control.WriteEntry("Module2.5 - autotest cuenta_desh " & codigo_desh_m5)
            End Try

        Catch ex As Exception
            ' Reached only for errors outside the two inner blocks; each recordset is closed if
            ' still open and then released.
            Err.Clear()
            If temp_part_m5 IsNot Nothing Then
                If temp_part_m5.State > 0 Then temp_part_m5.Close()

                temp_part_m5 = Nothing
            End If

            If temp_autotest_m5 IsNot Nothing Then
                If temp_autotest_m5.State > 0 Then temp_autotest_m5.Close()

                temp_autotest_m5 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.5 - cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
            eventlog_control.WriteEntry("Module2.5 - cuenta_desh " & codigo_desh_m5)
        End Try

    End Sub

    ''' <summary>
    ''' Reads cliente, deshabilitada, particiones and deshabilita_est in that order, each step
    ''' narrowing how the call is recorded. Any exception is logged with the account, partition and
    ''' code, and is not rethrown.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim estacion_evt_call0 As String
        Dim val_est_evt_call0 As Integer
        Dim cuenta_evt_call As New Recordset
        Dim deshabilitada_evt_call As New Recordset
        Dim desh_evt_call As New Recordset
        Dim est_desh_evt_call2 As Recordset = Nothing
        Dim est_desh_evt_call As Recordset = Nothing

        Try

            cuenta_evt_call.Open("select cuenta,estacion from cliente where cuenta = '" & txt_sql_m5(cuenta_evt_call0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If cuenta_evt_call.EOF = False Then
                ' Both a null and an empty station fall through to station "0".
                If IsDBNull(cuenta_evt_call.Fields("estacion").Value) = False And cuenta_evt_call.Fields("estacion").Value.ToString <> "" Then

                    Dim est_evt_call As New Recordset

                    ' The station value is inserted without quotes, and this lookup only confirms
                    ' that the station exists: an unknown station becomes "0", while a known one
                    ' keeps its number as text.
                    est_evt_call.Open("select * from estaciones where numero = " & cuenta_evt_call.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If est_evt_call.EOF = True Then
                        estacion_evt_call0 = "0"
                    Else
                        estacion_evt_call0 = cuenta_evt_call.Fields("estacion").Value.ToString
                    End If

                    est_evt_call.Close()
                Else
                    estacion_evt_call0 = "0"
                End If
            Else
                estacion_evt_call0 = "0"
            End If

            cuenta_evt_call.Close()


            ' The string converts to an Integer and back zero-padded to three digits: "07" becomes "007",
            ' "0" becomes "001" and "12" becomes "012". Non-numeric text throws, and the outer
            ' Catch logs it.
            val_est_evt_call0 = num_part_evt_call0
            If val_est_evt_call0 = 0 Then
                val_est_evt_call0 = 1
            End If
            num_part_evt_call0 = Format(val_est_evt_call0, "000")

            ' Disabled accounts take a separate path. The already padded partition number is
            ' passed to cuenta_desh with the other values, and no call record is written here.
            deshabilitada_evt_call.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & txt_sql_m5(cuenta_evt_call0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If deshabilitada_evt_call.EOF = False Then

                Dim loc_arr_call As String() = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing}

                ' The new thread is stored in the shared thread_evento_m5 field and is not waited
                ' on, so event_call returns while cuenta_desh may still be running.
                thread_evento_m5 = New Thread(AddressOf cuenta_desh)
                thread_evento_m5.Start(loc_arr_call)

                deshabilitada_evt_call.Close()

                Exit Function
            End If

            deshabilitada_evt_call.Close()

            ' The partition lookup uses the padded number, so a partition stored as "007" matches
            ' an incoming "7".
            desh_evt_call.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & txt_sql_m5(cuenta_evt_call0) & "' and num_part = '" & txt_sql_m5(num_part_evt_call0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If desh_evt_call.EOF = True Then
                est_desh_evt_call = New Recordset

                ' A station listed in deshabilita_est sends the call straight to history through
                ' hist_dat_id with the no-procedure note. An unlisted station routes it through
                ' temp_dat_id_m5 instead.
                est_desh_evt_call.Open("select * from deshabilita_est where numero = '" & txt_sql_m5(estacion_evt_call0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If est_desh_evt_call.EOF = True Then
                    If idioma = "English" Then
                        ' Code 3 marks a call whose partition was not found. Placeholders stand in
                        ' for the account and partition names, and the station number goes at
                        ' position 9.
                        temp_dat_id_m5({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m5({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If

                est_desh_evt_call.Close()
            Else
                ' Same station test as the branch above, but with code 8 and the names taken from
                ' the matched partition row.
                est_desh_evt_call2 = New Recordset

                est_desh_evt_call2.Open("select * from deshabilita_est where numero = '" & txt_sql_m5(estacion_evt_call0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If est_desh_evt_call2.EOF = True Then
                    If idioma = "English" Then
                        temp_dat_id_m5({cuenta_evt_call0, desh_evt_call.Fields("nom_cuenta").Value.ToString, desh_evt_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m5({cuenta_evt_call0, desh_evt_call.Fields("nom_cuenta").Value.ToString, desh_evt_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, desh_evt_call.Fields("nom_cuenta").Value.ToString, desh_evt_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, desh_evt_call.Fields("nom_cuenta").Value.ToString, desh_evt_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If

                est_desh_evt_call2.Close()

            End If

            desh_evt_call.Close()
        Catch ex As Exception
            Err.Clear()
            ' Each recordset that may still be open is closed here, so a failed lookup does not
            ' leave cursors open on dbs.
            If est_desh_evt_call2 IsNot Nothing AndAlso est_desh_evt_call2.State > 0 Then est_desh_evt_call2.Close()
            If est_desh_evt_call IsNot Nothing AndAlso est_desh_evt_call.State > 0 Then est_desh_evt_call.Close()
            If deshabilitada_evt_call IsNot Nothing Then
                If deshabilitada_evt_call.State > 0 Then deshabilitada_evt_call.Close()

                deshabilitada_evt_call = Nothing
            End If

            If desh_evt_call IsNot Nothing Then
                If desh_evt_call.State > 0 Then desh_evt_call.Close()

                desh_evt_call = Nothing
            End If

            If cuenta_evt_call IsNot Nothing Then
                If cuenta_evt_call.State > 0 Then cuenta_evt_call.Close()

                cuenta_evt_call = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.5 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)

        End Try

    End Function

    ''' <summary>
    ''' Returns True for exactly seven four-letter codes and False for any other text, including an
    ''' empty string. For example, "CINB" yields True and "CINX" yields False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m5 As String) As Boolean
        Try

            Select Case text_m5
                Case "ATNR"
                    Return True
                Case "APNR"
                    Return True
                Case "CINR"
                    Return True
                Case "TIEX"
                    Return True
                Case "CINB"
                    Return True
                Case "INOP"
                    Return True
                Case "CIOP"
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
