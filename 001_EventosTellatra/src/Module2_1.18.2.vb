' Turns a caller-ID call for an alarm account into an event record, choosing between
' temp_dat_id_m1 and hist_dat_id from database lookups through the shared connection dbs.
' event_call first resolves the account's station, normalises the partition, and stops early for
' accounts listed in deshabilitada by starting cuenta_desh on the shared thread_evento_m1 field.
' Otherwise the partition row decides the type code and names, and the station's presence in
' deshabilita_est decides the target routine. Every record's labels and operator text switch
' between English and Spanish on the global idioma. val_cuenta_rpt is a standalone check of a text
' against seven fixed codes.
Partial Module Module2_1

    ''' <summary>
    ''' Runs on its own thread for an account found in deshabilitada. It records one "account
    ''' disabled" event with type "9", then resets the account's autotest timer when that row is not
    ''' synchronous.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m1 As Object())

        ' Positions follow the array built in event_call: 0 account, 1 padded partition, 2 code, 3
        ' user/zone, 4 channel, 5 receptor, 6 line. So ho_dat_m1 and fe_dat_m1 carry the receptor
        ' and line, and they go into the same hist_dat_id slots that event_call uses for them.
        Dim cuenta_m1 As Object = array_desh_m1(0)
        Dim num_part_m1 As Object = array_desh_m1(1)
        Dim codigo_m1 As Object = array_desh_m1(2)
        Dim us_zn_m1 As Object = array_desh_m1(3)
        Dim canal_m1 As Object = array_desh_m1(4)
        Dim ho_dat_m1 As Object = array_desh_m1(5)
        Dim fe_dat_m1 As Object = array_desh_m1(6)

        ' Both recordsets are created before the Try so the outer Catch can close whichever one is
        ' still open.
        Dim rec_m1 As New ADODB.Recordset
        Dim rec_m2 As New ADODB.Recordset

        Try
            Try
                ' Doubling single quotes keeps the value inside the SQL literal.
                rec_m1.Open("select * from particiones where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' A missing partition row still records the event, with "NO FOUND" / "NO
                ' ENCONTRADO" in place of the account and partition names. The times are local
                ' 24-hour values, e.g. 14:05:09 gives "14:05:09".
                If Not (rec_m1.EOF) Then
                    If idioma = "English" Then
                        hist_dat_id({cuenta_m1, num_part_m1, codigo_m1, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rec_m1.Fields("nom_cuenta").Value.ToString, rec_m1.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", ho_dat_m1, fe_dat_m1, Nothing})
                    Else
                        hist_dat_id({cuenta_m1, num_part_m1, codigo_m1, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rec_m1.Fields("nom_cuenta").Value.ToString, rec_m1.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", ho_dat_m1, fe_dat_m1, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_m1, num_part_m1, codigo_m1, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", ho_dat_m1, fe_dat_m1, Nothing})
                    Else
                        hist_dat_id({cuenta_m1, num_part_m1, codigo_m1, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", ho_dat_m1, fe_dat_m1, Nothing})
                    End If
                End If
                ' On success the variable is set to Nothing, so the outer Catch skips this
                ' recordset.
                rec_m1.Close()
                rec_m1 = Nothing
            Catch ex As Exception
                ' Clears the legacy Err object so a stale VB error state does not carry into the
                ' next step.
                Err.Clear()
                ' State 0 is ADO's closed state, so only a recordset left open by the failing call
                ' is closed.
                If Not (rec_m1 Is Nothing) AndAlso rec_m1.State > 0 Then
                    rec_m1.Close()
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - particiones cuenta_desh -  " & cuenta_m1 & " num_part: " & num_part_m1 & " codigo: " & codigo_m1)
                eventlog_control.WriteEntry("Module2.1 - particiones cuenta_desh " & codigo_m1)
            End Try

            ' This block has its own Try, so a failed particiones lookup is logged and the
            ' autotest reset still runs.
            Try
                rec_m2.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not (rec_m2.EOF) Then
                    ' A DBNull in sincronico skips the reset. A Boolean column renders as "False"
                    ' through ToString, so only non-synchronous rows are updated.
                    If Not (IsDBNull(rec_m2.Fields("sincronico").Value)) Then
                        If rec_m2.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 to '0' and restamps hor_ini and fecha with the current
                            ' local time and date, matched on the same account and partition pair
                            ' that was read.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'")
                        End If
                    End If
                End If
                rec_m2.Close()
                rec_m2 = Nothing

            Catch ex As Exception
                Err.Clear()
                If Not (rec_m2 Is Nothing) AndAlso rec_m2.State > 0 Then
                    rec_m2.Close()
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest cuenta_desh -  " & cuenta_m1 & " num_part: " & num_part_m1 & " codigo: " & codigo_m1)
                eventlog_control.WriteEntry("Module2.1 - autotest cuenta_desh " & codigo_m1)
            End Try

        Catch ex As Exception
            ' Reached only by failures outside the two inner blocks. Each recordset is closed only
            ' if it still exists and is open.
            Err.Clear()
            If Not (rec_m1 Is Nothing) Then
                If rec_m1.State > 0 Then
                    rec_m1.Close()
                End If
                rec_m1 = Nothing
            End If
            If Not (rec_m2 Is Nothing) Then
                If rec_m2.State > 0 Then
                    rec_m2.Close()
                End If
                rec_m2 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - cuenta_desh -  " & cuenta_m1 & " num_part: " & num_part_m1 & " codigo: " & codigo_m1)
            eventlog_control.WriteEntry("Module2.1 - cuenta_desh " & codigo_m1)
        End Try
    End Sub

    ''' <summary>
    ''' The returned Boolean is never assigned. Callers get their result only through the records
    ''' written by temp_dat_id_m1, hist_dat_id or cuenta_desh.
    ''' </summary>
    Private Function event_call(cuenta_evt_call0 As String, num_part_evt_call0 As String, codigo_evt_call0 As String, us_zn_evt_call0 As String, canal_evt_call0 As String, receptor_evt_call0 As String, linea_evt_call0 As String) As Boolean

        Dim con As Integer
        Dim conex_call As String
        Dim rec_m1 As New ADODB.Recordset
        Dim rec_m2 As New ADODB.Recordset
        Dim rec_m3 As New ADODB.Recordset
        Dim rec_m6 As ADODB.RecordsetClass = Nothing
        Dim rec_m7 As ADODB.RecordsetClass = Nothing
        Try
            ' conex_call ends up as the account's station number only when the client row has a
            ' non-empty estacion that also exists in estaciones. A missing client, an empty
            ' station or an unknown station all give "0".
            rec_m1.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not (rec_m1.EOF) Then
                If Not (IsDBNull(rec_m1.Fields("estacion").Value)) And rec_m1.Fields("estacion").Value.ToString <> "" Then
                    Dim rec_m4 As New ADODB.RecordsetClass
                    ' The station value is appended without quotes, so it is compared as a number
                    ' against estaciones.numero.
                    rec_m4.Open("select * from estaciones where numero = " & rec_m1.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rec_m4.EOF Then
                        conex_call = "0"
                    Else
                        conex_call = rec_m1.Fields("estacion").Value.ToString
                    End If
                    rec_m4.Close()
                Else
                    conex_call = "0"
                End If
            Else
                conex_call = "0"
            End If
            rec_m1.Close()

            ' CInt throws on non-numeric input, which jumps to the Catch and queues nothing.
            ' Partition 0 is treated as 1. It is zero-padded to three digits: "0" becomes
            ' "001", "3" becomes "003", "12" becomes "012".
            con = CInt(num_part_evt_call0)
            If con = 0 Then
                con = 1
            End If
            num_part_evt_call0 = Format(con, "000")

            ' The disabled check uses only the account. Every partition of a listed account takes
            ' the cuenta_desh path.
            rec_m2.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not (rec_m2.EOF) Then
                ' thread_evento_m1 is a shared field, so each disabled call replaces the reference
                ' to the previous thread. That earlier thread keeps running on its own.
                thread_evento_m1 = New System.Threading.Thread(AddressOf cuenta_desh)
                ' The String array is passed as the thread argument and read by cuenta_desh as
                ' Object(). The trailing Nothing is not read there.
                thread_evento_m1.Start(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing})
                rec_m2.Close()
                ' The recordset is closed before Exit Function because this early exit skips the
                ' close that follows.
                Exit Function
            Else
                rec_m2.Close()
            End If

            ' The lookup uses the padded partition from above. For example, an input of "3" is
            ' matched as '003' in particiones.num_part.
            rec_m3.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & Replace(num_part_evt_call0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' An unknown partition gives type "3" with "NO FOUND" names. A known partition, in the
            ' Else branch, gives type "8" with nom_cuenta and particion from this row.
            If rec_m3.EOF Then
                rec_m7 = New ADODB.RecordsetClass
                ' A conex_call of "0" is looked up as station '0' like any other, so a row
                ' numbered '0' in deshabilita_est would also route accounts without a station.
                rec_m7.Open("select * from deshabilita_est where numero = '" & Replace(conex_call, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' With no deshabilita_est row for the station, the event goes to temp_dat_id_m1,
                ' carrying the code and channel text, the padded partition, the station, receptor
                ' and line.
                If rec_m7.EOF Then
                    If idioma = "English" Then
                        temp_dat_id_m1({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, conex_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m1({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, conex_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    ' With a deshabilita_est row for the station, the event goes straight to
                    ' hist_dat_id, stamped with the current time and the "No Procedure Selected
                    ' Event" operator text, and temp_dat_id_m1 is skipped.
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rec_m7.Close()
            Else
                ' Mirrors the branch above, but takes the account and partition names from rec_m3
                ' and uses type "8".
                rec_m6 = New ADODB.RecordsetClass
                rec_m6.Open("select * from deshabilita_est where numero = '" & Replace(conex_call, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_m6.EOF Then
                    If idioma = "English" Then
                        temp_dat_id_m1({cuenta_evt_call0, rec_m3.Fields("nom_cuenta").Value.ToString, rec_m3.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, conex_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    Else
                        temp_dat_id_m1({cuenta_evt_call0, rec_m3.Fields("nom_cuenta").Value.ToString, rec_m3.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, conex_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rec_m3.Fields("nom_cuenta").Value.ToString, rec_m3.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rec_m3.Fields("nom_cuenta").Value.ToString, rec_m3.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                    End If
                End If
                rec_m6.Close()
            End If
            rec_m3.Close()

        Catch ex As Exception
            ' Closes any recordset the failure left open. The log entry shows the partition as it
            ' stood at that point, padded or as received, depending on where the failure happened.
            Err.Clear()
            If Not (rec_m2 Is Nothing) Then
                If rec_m2.State > 0 Then
                    rec_m2.Close()
                End If
                rec_m2 = Nothing
            End If
            If Not (rec_m3 Is Nothing) Then
                If rec_m3.State > 0 Then
                    rec_m3.Close()
                End If
                rec_m3 = Nothing
            End If
            If Not (rec_m6 Is Nothing) Then
                If rec_m6.State > 0 Then
                    rec_m6.Close()
                End If
                rec_m6 = Nothing
            End If
            If Not (rec_m7 Is Nothing) Then
                If rec_m7.State > 0 Then
                    rec_m7.Close()
                End If
                rec_m7 = Nothing
            End If
            If Not (rec_m1 Is Nothing) Then
                If rec_m1.State > 0 Then
                    rec_m1.Close()
                End If
                rec_m1 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only for an exact, case-sensitive match with one of seven fixed codes. For
    ''' example, "ATNR" is True, while "atnr" or "ATNR " is False. VB's = treats Nothing as an empty
    ''' string, so Nothing gives False.
    ''' </summary>
    Private Function val_cuenta_rpt(text_m1 As String) As Boolean
        Try
            If text_m1 = "ATNR" Then
                Return True
            ElseIf text_m1 = "APNR" Then
                Return True
            ElseIf text_m1 = "CINR" Then
                Return True
            ElseIf text_m1 = "TIEX" Then
                Return True
            ElseIf text_m1 = "CINB" Then
                Return True
            ElseIf text_m1 = "INOP" Then
                Return True
            ElseIf text_m1 = "CIOP" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception is treated as no match, so the function returns False.
            Err.Clear()
            Return False
        End Try
    End Function

End Module
