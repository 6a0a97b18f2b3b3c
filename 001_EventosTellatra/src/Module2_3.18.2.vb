' Handles incoming phone-detection events for accounts, using the ADODB connection held in dbs.
' event_call first resolves the client's station and normalizes the partition to three digits. If
' the account is listed in deshabilitada, event_call hands the event to cuenta_desh on a new
' thread and stops. Otherwise it looks up the partition and the station's deshabilita_est entry to
' choose between temp_dat_id_m3 and a direct history write through hist_dat_id. cuenta_desh
' records a disabled-account history entry and resets the timer fields of non-synchronous autotest
' rows. All label text follows the module-level idioma setting, and val_cuenta_rpt is a separate
' test against seven four-letter codes.
Imports ADODB

Partial Module Module2_3

    ''' <summary>
    ''' Runs on its own thread, started by event_call with a String array as the thread argument,
    ''' read in the order cuenta, num_part, codigo, us_zn, canal, receptor, linea. The two database
    ''' steps sit in separate Try blocks, so a failure while writing the history entry still lets
    ''' the autotest update run.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m3 As Object())

        ' These reads happen before any Try. event_call always passes an eight-slot array, so
        ' indices 0 to 6 are filled, and the partition arrives already padded to three digits,
        ' such as "001".
        Dim cuenta_Cta_desh_m3 As Object = array_desh_m3(0)
        Dim num_part_Cta_desh_m3 As Object = array_desh_m3(1)
        Dim codigo_Cta_desh_m3 As Object = array_desh_m3(2)
        Dim us_zn_Cta_desh_m3 As Object = array_desh_m3(3)
        Dim canal_Cta_desh_m3 As Object = array_desh_m3(4)
        Dim receptor_Cta_desh_m3 As Object = array_desh_m3(5)
        Dim linea_Cta_desh_m3 As Object = array_desh_m3(6)

        ' Both recordsets are created up front so the outer Catch can close whichever one is still
        ' open.
        Dim rec_part_m0 As New Recordset
        Dim rec_auto_m0 As New Recordset


        Try

            Try

                ' Only the account text has its single quotes doubled before being placed in the
                ' query.
                rec_part_m0.Open("select * from particiones where cuenta_mst = '" & Replace(cuenta_Cta_desh_m3, "'", "''") & "' and num_part = '" & num_part_Cta_desh_m3 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


                ' A matching partition row supplies the account name and partition name for the
                ' history entry. With no row, the same entry is written with not-found
                ' placeholders. Both cases use the fixed type "9" and repeat the label in both
                ' description slots.
                If rec_part_m0.EOF = False Then

                    ' Any idioma value other than "English" falls through to the Spanish texts.
                    ' Time and date are taken separately from the local clock as HH:mm:ss and
                    ' dd/MM/yyyy text.
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_Cta_desh_m3, num_part_Cta_desh_m3, codigo_Cta_desh_m3, "ACCOUNT DISABLED", _
                                            "9", "ACCOUNT DISABLED", _
                                             rec_part_m0.Fields("nom_cuenta").Value.ToString, rec_part_m0.Fields("particion").Value.ToString, _
                                             Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                             Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_Cta_desh_m3, linea_Cta_desh_m3, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_Cta_desh_m3, num_part_Cta_desh_m3, codigo_Cta_desh_m3, "CUENTA DESHABILITADA", _
                                            "9", "CUENTA DESHABILITADA", _
                                             rec_part_m0.Fields("nom_cuenta").Value.ToString, rec_part_m0.Fields("particion").Value.ToString, _
                                             Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                             Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_Cta_desh_m3, linea_Cta_desh_m3, Nothing})
                    End If

                Else

                    ' Same 14-slot layout as above, with the name and partition slots holding the
                    ' not-found text in the chosen language.
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_Cta_desh_m3, num_part_Cta_desh_m3, codigo_Cta_desh_m3, "ACCOUNT DISABLED", _
                                                "9", "ACCOUNT DISABLED", _
                                                 "NO FOUND", "NO FOUND", _
                                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                 Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_Cta_desh_m3, linea_Cta_desh_m3, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_Cta_desh_m3, num_part_Cta_desh_m3, codigo_Cta_desh_m3, "CUENTA DESHABILITADA", _
                                                "9", "CUENTA DESHABILITADA", _
                                                 "NO ENCONTRADO", "NO ENCONTRADO", _
                                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                 Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_Cta_desh_m3, linea_Cta_desh_m3, Nothing})

                    End If

                End If

                ' Setting the variable to Nothing after closing lets the outer Catch skip this
                ' recordset.
                rec_part_m0.Close()
                rec_part_m0 = Nothing

            Catch ex As Exception
                ' Err.Clear resets the Visual Basic Err object so the handled error does not
                ' linger. The recordset is closed only if State is above zero, because Open may
                ' have failed before anything was opened.
                Err.Clear()
                If rec_part_m0 IsNot Nothing AndAlso rec_part_m0.State > 0 Then rec_part_m0.Close()

                ' The error log gets the account, partition and code, while the Windows event log
                ' gets only the event code.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - particiones cuenta_desh -  " & cuenta_Cta_desh_m3 & " num_part: " & num_part_Cta_desh_m3 & " codigo: " & codigo_Cta_desh_m3)
                eventlog_control.WriteEntry("Module2.3 - particiones cuenta_desh " & codigo_Cta_desh_m3)

            End Try


            Try

                ' The recordset is opened read-only, so the change below goes through dbs.Execute
                ' instead of editing the row in place.
                rec_auto_m0.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_Cta_desh_m3, "'", "''") & "' and num_part = '" & num_part_Cta_desh_m3 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_auto_m0.EOF = False Then

                    ' Only a row whose sincronico value is present and reads "False" is reset; a
                    ' NULL or "True" value leaves autotest untouched. The comparison depends on a
                    ' Boolean column turning into the text "False" through ToString.
                    If Not IsDBNull(rec_auto_m0.Fields("sincronico").Value) Then

                        ' The update sets temp1 to '0' and stamps hor_ini and fecha with the
                        ' current local time and date, in the same HH:mm:ss and dd/MM/yyyy formats
                        ' as the history entries.
                        If rec_auto_m0.Fields("sincronico").Value.ToString = "False" Then

                            '############################# actualiza tabla autotest autotests ######################################
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_Cta_desh_m3, "'", "''") & "' and num_part = '" & num_part_Cta_desh_m3 & "'")
                            '############################# actualiza tabla autotest autotests ######################################

                        End If

                    End If

                End If

                rec_auto_m0.Close()
                rec_auto_m0 = Nothing

            Catch ex As Exception

                Err.Clear()
                ' Same cleanup pattern as the partition block: close only if open, then log with
                ' the account, partition and code.
                If rec_auto_m0 IsNot Nothing AndAlso rec_auto_m0.State > 0 Then rec_auto_m0.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest cuenta_desh -  " & cuenta_Cta_desh_m3 & " num_part: " & num_part_Cta_desh_m3 & " codigo: " & codigo_Cta_desh_m3)
                eventlog_control.WriteEntry("Module2.3 - autotest cuenta_desh " & codigo_Cta_desh_m3)

            End Try

        Catch ex As Exception

            ' Reached only if something inside the inner handlers themselves throws, such as a
            ' logging call. Each recordset that is still open is closed, then released.
            Err.Clear()
            If rec_part_m0 IsNot Nothing Then
                If rec_part_m0.State > 0 Then
                    rec_part_m0.Close()
                End If
                rec_part_m0 = Nothing
            End If

            If rec_auto_m0 IsNot Nothing Then
                If rec_auto_m0.State > 0 Then
                    rec_auto_m0.Close()
                End If
                rec_auto_m0 = Nothing
            End If

            ' The message names the outer handler, which tells it apart from the two inner
            ' handlers' messages.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - cuenta_desh -  " & cuenta_Cta_desh_m3 & " num_part: " & num_part_Cta_desh_m3 & " codigo: " & codigo_Cta_desh_m3)
            eventlog_control.WriteEntry("Module2.3 - cuenta_desh " & codigo_Cta_desh_m3)

        End Try

    End Sub

    ''' <summary>
    ''' Handles one detection event through three possible routes. A disabled account goes to
    ''' cuenta_desh on a background thread. Otherwise the partition lookup picks the type: "3" with
    ''' not-found text when the partition is unknown, or "8" with the stored names when it is found.
    ''' The station's deshabilita_est entry then decides between temp_dat_id_m3 and a direct history
    ''' write.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String _
                              , ByVal num_part_evt_call0 As String _
                              , ByVal codigo_evt_call0 As String _
                              , ByVal us_zn_evt_call0 As String _
                              , ByVal canal_evt_call0 As String _
                              , ByVal receptor_evt_call0 As String _
                              , ByVal linea_evt_call0 As String) As Boolean

        Dim rec_cliente_evt_call0 As New Recordset
        Dim rec_dsh_rt1_evt_call0 As New Recordset
        Dim rec_part_evt_call0 As New Recordset
        ' Left as Nothing until one of the partition branches creates it, which is why the Catch
        ' tests it before closing.
        Dim dsh_est_evt_call0 As Recordset = Nothing

        Dim numero_estacion_evt_call0 As String
        Dim part_evt_call0 As Integer

        Try

            ' The client's estacion is kept only if it is non-empty and a row with that numero
            ' exists in estaciones. A missing client, an empty or NULL station, or an unknown
            ' station all yield "0". Example: estacion 12 with an estaciones row gives "12", and
            ' without one gives "0".
            rec_cliente_evt_call0.Open("select cuenta,estacion from cliente where cuenta = '" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_cliente_evt_call0.EOF = False Then
                If Not IsDBNull(rec_cliente_evt_call0.Fields("estacion").Value) And rec_cliente_evt_call0.Fields("estacion").Value.ToString <> "" Then
                    Dim blo_estacion As New Recordset
                    ' The station number goes into this query unquoted, while the deshabilita_est
                    ' lookups below quote it as text.
                    blo_estacion.Open("select * from estaciones where numero = " + rec_cliente_evt_call0.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If blo_estacion.EOF = True Then
                        numero_estacion_evt_call0 = "0"
                    Else
                        numero_estacion_evt_call0 = rec_cliente_evt_call0.Fields("estacion").Value.ToString
                    End If
                    blo_estacion.Close()
                Else
                    numero_estacion_evt_call0 = "0"
                End If
            Else
                numero_estacion_evt_call0 = "0"
            End If
            rec_cliente_evt_call0.Close()

            ' Implicit conversion from the partition text to Integer. Non-numeric text throws and
            ' lands in the Catch, which logs the value as received. Leading zeros are dropped
            ' here, so "07" becomes 7.
            part_evt_call0 = num_part_evt_call0

            ' Partition 0 is treated as partition 1, so events for "0" or "000" are filed under
            ' "001".
            If part_evt_call0 = 0 Then
                part_evt_call0 = 1
            End If

            ' Pads to at least three digits for the queries below: 7 becomes "007" and 12 becomes
            ' "012", while 1000 keeps all four digits.
            num_part_evt_call0 = Format(part_evt_call0, "000")

            ' The disabled-account check runs before any partition lookup and matches on the
            ' account alone, so every partition of a listed account is diverted.
            rec_dsh_rt1_evt_call0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_dsh_rt1_evt_call0.EOF = False Then
                ' Eight slots are allocated (indices 0 to 7), and the first seven are set in the
                ' order cuenta_desh reads them.
                Dim array_desh_m3(7) As String
                array_desh_m3(0) = cuenta_evt_call0
                array_desh_m3(1) = num_part_evt_call0
                array_desh_m3(2) = codigo_evt_call0
                array_desh_m3(3) = us_zn_evt_call0
                array_desh_m3(4) = canal_evt_call0
                array_desh_m3(5) = receptor_evt_call0
                array_desh_m3(6) = linea_evt_call0

                ' Each disabled event starts a new thread stored in the shared thread_evento_m3
                ' field, replacing the previous reference. event_call does not wait for it, so the
                ' history entry and autotest update may finish after this function has returned.
                thread_evento_m3 = New System.Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m3.Start(array_desh_m3)

                rec_dsh_rt1_evt_call0.Close()
                ' The recordset is closed before the early exit, and the partition and station
                ' steps are skipped entirely for disabled accounts.
                Exit Function
            End If
            rec_dsh_rt1_evt_call0.Close()

            rec_part_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "' and num_part = '" + num_part_evt_call0 + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_part_evt_call0.EOF = True Then


                ' Created only inside this branch; the Catch closes it only when it exists and is
                ' open.
                dsh_est_evt_call0 = New Recordset

                ' Looks up the resolved station, which is "0" when none was resolved. No row sends
                ' the event to temp_dat_id_m3 with the channel appended to the code. A row writes
                ' it directly to history as an automatic dispatch with no procedure selected.
                dsh_est_evt_call0.Open("select * from deshabilita_est where numero = '" + numero_estacion_evt_call0 + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If dsh_est_evt_call0.EOF = True Then
                    If idioma = "English" Then
                        ' Field order for temp_dat_id_m3: account, account name, partition name,
                        ' label, type, code followed by the channel in parentheses, "CALL ID - "
                        ' plus code, padded partition, station, two empty fields, receiver, line,
                        ' one empty field and a trailing Nothing.
                        temp_dat_id_m3(New String() {cuenta_evt_call0 _
                                       , "NO FOUND" _
                                       , "NO FOUND" _
                                       , "DETECTION PHONE" _
                                       , "3" _
                                       , codigo_evt_call0 + " - (" + canal_evt_call0 + ")" _
                                       , "CALL ID - " + codigo_evt_call0 _
                                       , num_part_evt_call0 _
                                       , numero_estacion_evt_call0 _
                                       , "" _
                                       , "" _
                                       , receptor_evt_call0 _
                                       , linea_evt_call0 _
                                       , "" _
                                       , Nothing})
                    Else
                        temp_dat_id_m3(New String() {cuenta_evt_call0 _
                                               , "NO ENCONTRADO" _
                                               , "NO ENCONTRADO" _
                                               , "DETECCION TELEFONICA" _
                                               , "3" _
                                               , codigo_evt_call0 + " - (" + canal_evt_call0 + ")" _
                                               , "CALL ID - " + codigo_evt_call0 _
                                               , num_part_evt_call0 _
                                               , numero_estacion_evt_call0 _
                                               , "" _
                                               , "" _
                                               , receptor_evt_call0 _
                                               , linea_evt_call0 _
                                               , "" _
                                               , Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' Uses the same 14-slot history layout as cuenta_desh, with the call-id
                        ' text in the description slot and the dispatch text saying no procedure
                        ' was selected.
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, _
                                                    "DETECTION PHONE", "3", _
                                                    "CALL ID - " + codigo_evt_call0, _
                                                    "NO FOUND", "NO FOUND", _
                                                    Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                    Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, _
                                                    linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, _
                                                    "DETECCION TELEFONICA", "3", _
                                                    "CALL ID - " + codigo_evt_call0, _
                                                     "NO ENCONTRADO", "NO ENCONTRADO", _
                                                     Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                     Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, _
                                                     linea_evt_call0, Nothing})

                    End If
                End If
                dsh_est_evt_call0.Close()
            Else

                ' Same station check as the not-found branch, but the account and partition names
                ' are read from the particiones row, which stays open until this branch is done.
                dsh_est_evt_call0 = New Recordset

                dsh_est_evt_call0.Open("select * from deshabilita_est where numero = '" + numero_estacion_evt_call0 + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If dsh_est_evt_call0.EOF = True Then
                    If idioma = "English" Then
                        ' Same layout as the not-found call, with type "8" and the stored
                        ' nom_cuenta and particion in slots 1 and 2.
                        temp_dat_id_m3(New String() {cuenta_evt_call0 _
                                       , rec_part_evt_call0.Fields("nom_cuenta").Value.ToString _
                                       , rec_part_evt_call0.Fields("particion").Value.ToString _
                                       , "DETECTION PHONE" _
                                       , "8" _
                                       , codigo_evt_call0 + " - (" + canal_evt_call0 + ")" _
                                       , "CALL ID - " + codigo_evt_call0 _
                                       , num_part_evt_call0 _
                                       , numero_estacion_evt_call0 _
                                       , "" _
                                       , "" _
                                       , receptor_evt_call0 _
                                       , linea_evt_call0 _
                                       , "" _
                                       , Nothing})
                    Else
                        temp_dat_id_m3(New String() {cuenta_evt_call0 _
                                               , rec_part_evt_call0.Fields("nom_cuenta").Value.ToString _
                                               , rec_part_evt_call0.Fields("particion").Value.ToString _
                                               , "DETECCION TELEFONICA" _
                                               , "8" _
                                               , codigo_evt_call0 + " - (" + canal_evt_call0 + ")" _
                                               , "CALL ID - " + codigo_evt_call0 _
                                               , num_part_evt_call0 _
                                               , numero_estacion_evt_call0 _
                                               , "" _
                                               , "" _
                                               , receptor_evt_call0 _
                                               , linea_evt_call0 _
                                               , "" _
                                               , Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        ' Direct history write for a known partition on a station listed in
                        ' deshabilita_est, carrying type "8" and the stored names.
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, _
                                                    "DETECTION PHONE", "8", _
                                                    "CALL ID - " + codigo_evt_call0, _
                                                    rec_part_evt_call0.Fields("nom_cuenta").Value.ToString, rec_part_evt_call0.Fields("particion").Value.ToString, _
                                                    Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                    Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, _
                                                    linea_evt_call0, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, _
                                                    "DETECCION TELEFONICA", "8", _
                                                    "CALL ID - " + codigo_evt_call0, _
                                                     rec_part_evt_call0.Fields("nom_cuenta").Value.ToString, rec_part_evt_call0.Fields("particion").Value.ToString, _
                                                     Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                     Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, _
                                                     linea_evt_call0, Nothing})
                    End If
                End If
                dsh_est_evt_call0.Close()

            End If
            ' Closed only after the branch above has read nom_cuenta and particion from it.
            rec_part_evt_call0.Close()

            Exit Function

        Catch ex As Exception

            ' Each recordset is closed only while still open, then released. Unlike cuenta_desh,
            ' no Windows event log entry is written here.
            Err.Clear()
            If dsh_est_evt_call0 IsNot Nothing AndAlso dsh_est_evt_call0.State > 0 Then dsh_est_evt_call0.Close()
            If rec_dsh_rt1_evt_call0 IsNot Nothing Then
                If rec_dsh_rt1_evt_call0.State > 0 Then
                    rec_dsh_rt1_evt_call0.Close()
                End If
                rec_dsh_rt1_evt_call0 = Nothing
            End If

            If rec_part_evt_call0 IsNot Nothing Then
                If rec_part_evt_call0.State > 0 Then
                    rec_part_evt_call0.Close()
                End If
                rec_part_evt_call0 = Nothing
            End If

            If rec_cliente_evt_call0 IsNot Nothing Then
                If rec_cliente_evt_call0.State > 0 Then
                    rec_cliente_evt_call0.Close()
                End If
                rec_cliente_evt_call0 = Nothing
            End If

            ' The partition in the message is whatever the variable held when the error occurred:
            ' the raw text if conversion failed, or the padded form after that point.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - event_call -  " + cuenta_evt_call0 + " num_part: " + num_part_evt_call0 + " codigo: " + codigo_evt_call0)


        End Try

    End Function

    ''' <summary>
    ''' Returns True when the text equals one of ATNR, APNR, CINR, TIEX, CINB, INOP or CIOP, and
    ''' False for anything else, including Nothing or an empty string.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m3 As String) As Boolean
        Try
            If text_m3 = "ATNR" Then

                Return True

            ElseIf text_m3 = "APNR" Then

                Return True

            ElseIf text_m3 = "CINR" Then

                Return True

            ElseIf text_m3 = "TIEX" Then

                Return True

            ElseIf text_m3 = "CINB" Then

                Return True

            ElseIf text_m3 = "INOP" Then

                Return True

            ElseIf text_m3 = "CIOP" Then

                Return True


            Else

                Return False

            End If
        Catch ex As Exception
            ' Any error is swallowed and reported as False, the same answer as for an unlisted
            ' code.
            Err.Clear()

            Return False

        End Try

    End Function
End Module
