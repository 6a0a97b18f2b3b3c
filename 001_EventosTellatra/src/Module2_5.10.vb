Partial Module Module2_5

    ''' <summary>
    ''' Handles one opening event whose fields arrive packed in an object array. It first tries to
    ''' tie the opening to a row in usuarios for the same account and num_part. If that fails, it
    ''' handles the opening without a user row. In both paths the event is classed by schedule:
    ''' fuera_apert is checked before pasada_apert, and the plain event comes otherwise. The event
    ''' is stored as pending or as history, varios_apertura is called, and a notification thread is
    ''' started. Every path reaches fin_apertura, where the usuarios recordset is closed.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m5() As Object)

        ' The unpacking runs before any Try, so the caller must pass at least 16 elements, indexes
        ' 0 to 15. A shorter array throws out of this method instead of being logged here. Index
        ' 15 is the client id and is only used as a fallback for the user at index 3.
        Dim txtcuenta_apertura As Object = array_apertura_m5(0)
        Dim txtnumpart_apertura As Object = array_apertura_m5(1)
        Dim txtcodigo_apertura As Object = array_apertura_m5(2)
        Dim txtusuario_apertura As Object = array_apertura_m5(3)
        Dim txtestado_apertura As Object = array_apertura_m5(4)
        Dim txtdescripcion_apertura As Object = array_apertura_m5(5)
        Dim txtcidevento_apertura As Object = array_apertura_m5(6)
        Dim txtparticion_apertura As Object = array_apertura_m5(7)
        Dim txtdispositivo_apertura As Object = array_apertura_m5(8)
        Dim txtnumero_apertura As Object = array_apertura_m5(9)
        Dim txtnombres_apertura As Object = array_apertura_m5(10)
        Dim txtnemonico_apertura As Object = array_apertura_m5(11)
        Dim txtetiquetaevento_apertura As Object = array_apertura_m5(12)
        Dim txtcategoria_apertura As Object = array_apertura_m5(13)
        Dim txtzona_apertura As Object = array_apertura_m5(14)
        Dim txtidcliente_apertura As Object = array_apertura_m5(15)

        ' The usuarios recordset is shared by both paths and closed once at fin_apertura. The
        ' outer Catch also checks it, so it is declared outside the Try.
        Dim rs_apertura As New ADODB.Recordset
        Dim rs_dese As ADODB.RecordsetClass
        Dim evento_registrado As Boolean = False
        ' The bound 3 gives four slots, 0 to 3, but only slots 0 to 2 are set and sent to the
        ' notifier. They are always empty strings here.
        Dim hay_fuera_apert(3) As String
        hay_fuera_apert(0) = ""
        hay_fuera_apert(1) = ""
        hay_fuera_apert(2) = ""

        Try

            ' Val returns 0 for an empty or non-numeric user, so a missing user is replaced by the
            ' client id. For example, user "" with client id 57 becomes 57, and every label below
            ' shows "(57)". And evaluates both sides, so the client id is compared even when a
            ' user is present.
            If Val(txtusuario_apertura) = 0 And txtidcliente_apertura > 0 Then
                txtusuario_apertura = txtidcliente_apertura
            End If

            rs_apertura = New ADODB.Recordset
            ' Single quotes are doubled so a value such as O'Brien becomes O''Brien inside the
            ' literal. Appending "" turns Nothing into an empty string before Replace. The cursor
            ' type is 2 (dynamic) and the lock type is 1 (read-only), so rows are only read.
            rs_apertura.Open("select * from usuarios where cuenta_mst = '" & Replace(txtcuenta_apertura & "", "'", "''") & "' and num_part = '" & Replace(txtnumpart_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Only zone values shorter than three characters try the per-user match. Zone "12"
                ' enters it, while "123" skips straight to the fallback checks after this Try.
                If Len(txtzona_apertura) < 3 Then

                    ' verifica_evento decides from code and state whether this event takes part in
                    ' user matching. When it returns False, the loop is skipped and the fallback
                    ' path handles the event.
                    If verifica_evento(txtcodigo_apertura, txtestado_apertura) = True Then

                        ' Rows are scanned in recordset order, and only the first row that
                        ' us_zn1_id accepts is handled. The GoTo after it leaves the loop and
                        ' skips the fallback path.
                        Do While Not rs_apertura.EOF

                            ' The usr column of the current row is compared with the resolved
                            ' user, which may now be the client id. A row with a Null usr would
                            ' fail in ToString and land in the inner Catch.
                            If us_zn1_id(rs_apertura.Fields("usr").Value.ToString, txtusuario_apertura) = True Then

                                ' Out-of-hours is tested first, so an opening that also counts as
                                ' past schedule is still recorded as after hours.
                                If fuera_apert(txtcuenta_apertura, txtnumpart_apertura) = True Then

                                    rs_dese = New ADODB.RecordsetClass
                                    ' A row in deshabilita_est for this numero decides where the
                                    ' event goes. No row sends it to the pending table. A row
                                    ' sends it straight to history marked as automatically
                                    ' dispatched.
                                    rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_dese.EOF Then

                                        ' Only the exact value "English" selects the English
                                        ' labels; any other value of idioma uses the Spanish text.
                                        If idioma = "English" Then

                                            ' The label argument joins code and names, e.g. code C
                                            ' with names N gives "C - (N)". The user label joins
                                            ' the usuarios nombre with the user, e.g. "Ana -
                                            ' (57)". "O" is passed as the status of the pending
                                            ' record.
                                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                                           txtdispositivo_apertura, "OPENING AFTER HOURS",
                                                           "2", txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                                           rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                           txtnumero_apertura, "O",
                                                            txtnemonico_apertura, txtetiquetaevento_apertura,
                                                            txtcategoria_apertura, "", Nothing)
                                        Else

                                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                                           txtdispositivo_apertura, "APERTURA FUERA DE HORARIO",
                                                           "2", txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                                           rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                           txtnumero_apertura, "O",
                                                            txtnemonico_apertura, txtetiquetaevento_apertura,
                                                            txtcategoria_apertura, "", Nothing)

                                        End If

                                        evento_registrado = True
                                        ' The result of varios_apertura does not change the flow.
                                        ' The call runs for its side effects in both the pending
                                        ' and history branches.
                                        If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                                        End If

                                    Else

                                        If idioma = "English" Then

                                            ' The time is formatted as 24-hour HH:mm:ss, e.g.
                                            ' 21:05:09, and the date as dd/MM/yyyy. The UTC round
                                            ' trip brings Now back to local time before
                                            ' formatting.
                                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "OPENING AFTER HOURS", "2", rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                        Else

                                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "APERTURA FUERA DE HORARIO", "2", rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                        End If

                                        evento_registrado = True
                                        varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                                    End If

                                    ' This closes only the deshabilita_est lookup. The usuarios
                                    ' recordset stays open because its current row is read again
                                    ' for the notification label below.
                                    rs_dese.Close()

                                    If idioma = "English" Then

                                        ' thread_sms_whats is a shared field and is overwritten on
                                        ' every call, so it only refers to the latest notification
                                        ' thread. The 15-element array sends account, partition,
                                        ' device, state text, description, code, user label,
                                        ' num_part, user, two empty strings, the three empty slots
                                        ' and Nothing. The notifier runs whether the event went to
                                        ' pending or to history.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "OPENING AFTER HOURS", "2", txtcodigo_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                                    Else

                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "APERTURA FUERA DE HORARIO", "2", txtcodigo_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                                    End If

                                Else

                                    ' This branch runs only when fuera_apert is False, so a
                                    ' past-schedule opening is recorded only when it is not
                                    ' already out of hours.
                                    If pasada_apert(txtcuenta_apertura, txtnumpart_apertura) = True Then

                                        rs_dese = New ADODB.RecordsetClass
                                        rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs_dese.EOF Then

                                            If idioma = "English" Then

                                                ' This is the same pending write as the after-hours
                                                ' case, but with the past-schedule label and the
                                                ' event's own description.
                                                temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                                               txtdispositivo_apertura, "OPENING HOURS LAST",
                                                               txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                                               rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                               txtnumero_apertura, "O",
                                                                txtnemonico_apertura, txtetiquetaevento_apertura,
                                                                txtcategoria_apertura, "", Nothing)
                                            Else

                                                temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                                               txtdispositivo_apertura, "APERTURA PASADA DE HORARIO",
                                                               txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                                               rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                               txtnumero_apertura, "O",
                                                                txtnemonico_apertura, txtetiquetaevento_apertura,
                                                                txtcategoria_apertura, "", Nothing)

                                            End If

                                            evento_registrado = True
                                            If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                                            End If

                                        Else

                                            If idioma = "English" Then

                                                hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "OPENING HOURS LAST", txtdescripcion_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                            Else

                                                hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "APERTURA PASADA DE HORARIO", txtdescripcion_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                            End If

                                            evento_registrado = True
                                            varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                                        End If

                                        rs_dese.Close()

                                        ' The past-schedule notification always sends "2" as the
                                        ' description, even when the stored record used the
                                        ' event's description.
                                        If idioma = "English" Then

                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "OPENING HOURS LAST", "2", txtcodigo_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                         txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                                        Else

                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "APERTURA PASADA DE HORARIO", "2", txtcodigo_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                         txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                                        End If

                                    Else

                                        ' The event is inside the schedule by both checks. It is
                                        ' stored with its own state and description instead of a
                                        ' schedule label.
                                        rs_dese = New ADODB.RecordsetClass
                                        rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs_dese.EOF Then

                                            ' No language split is needed here because the state
                                            ' and description come from the event itself.
                                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                                               txtdispositivo_apertura, txtestado_apertura,
                                                               txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                                               rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                               txtnumero_apertura, "O", txtnemonico_apertura, txtetiquetaevento_apertura, txtcategoria_apertura, "", Nothing)

                                            evento_registrado = True
                                            If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                                            End If

                                        Else

                                            ' Only the dispatch note differs by language in this
                                            ' branch; the state and description text come from the
                                            ' event.
                                            If idioma = "English" Then

                                                hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, txtestado_apertura, txtdescripcion_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                            Else

                                                hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, txtestado_apertura, txtdescripcion_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                                            End If

                                            evento_registrado = True
                                            varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                                        End If

                                        rs_dese.Close()

                                        ' With no schedule label there is no language choice, and
                                        ' the notification carries the raw state and description.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, txtestado_apertura, txtdescripcion_apertura, txtcodigo_apertura, rs_apertura.Fields("nombre").Value.ToString & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                                    End If

                                End If

                                ' The jump skips the fallback checks below, so a matched opening
                                ' is stored and notified only once, under the user's name.
                                GoTo fin_apertura

                            End If

                            ' Rows that us_zn1_id rejects are skipped. When the loop ends with no
                            ' match, control falls out of this Try into the fallback path.
                            rs_apertura.MoveNext()

                        Loop

                    End If

                End If

            Catch ex As Exception
                ' An exception anywhere in the user path is logged here. Unless the matched user's
                ' event was already written, execution then continues into the fallback checks.
                ' Anything already written or started before the failure is not undone.
                Err.Clear()
                If Not rs_dese Is Nothing AndAlso rs_dese.State > 0 Then rs_dese.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 1" & txtcuenta_apertura & " - " & txtparticion_apertura & " num_part: " & txtnumpart_apertura & " codigo: " & txtcodigo_apertura & " particion:" & txtdispositivo_apertura & " descrip: " & txtcidevento_apertura)
                If evento_registrado Then GoTo fin_apertura
            End Try

            ' The fallback runs when the zone is three or more characters long, verifica_evento
            ' rejected the event, no usuarios row matched, or the user path threw before the
            ' matched user's event was written. fuera_apert is called again here outside any inner
            ' Try. An exception in this call goes to the outer Catch.
            If fuera_apert(txtcuenta_apertura, txtnumpart_apertura) = True Then

                Try

                    rs_dese = New ADODB.RecordsetClass
                    rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_dese.EOF Then

                        If idioma = "English" Then

                            ' With no usuarios row to name the user, the cidevento value stands in
                            ' for the name. For cidevento X and user 57 the label is "X - (57)".
                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                       txtdispositivo_apertura, "OPENING AFTER HOURS",
                                       "2", txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                       txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                       txtnumero_apertura, "O",
                                        txtnemonico_apertura, txtetiquetaevento_apertura,
                                        txtcategoria_apertura, "", Nothing)
                        Else

                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                       txtdispositivo_apertura, "APERTURA FUERA DE HORARIO",
                                       "2", txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                       txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                       txtnumero_apertura, "O",
                                        txtnemonico_apertura, txtetiquetaevento_apertura,
                                        txtcategoria_apertura, "", Nothing)

                        End If

                        ' As in the user path, the result of varios_apertura does not change the
                        ' flow.
                        If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                        End If

                    Else

                        If idioma = "English" Then

                            ' The history time and date come from two separate Now calls formatted
                            ' as HH:mm:ss and dd/MM/yyyy.
                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "OPENING AFTER HOURS", "2", txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        Else

                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "APERTURA FUERA DE HORARIO", "2", txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        End If

                        varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                    End If

                    rs_dese.Close()

                    If idioma = "English" Then

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' The notification label uses the same cidevento-based text that was
                        ' stored.
                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "OPENING AFTER HOURS", "2", txtcodigo_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                    Else

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "APERTURA FUERA DE HORARIO", "2", txtcodigo_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rs_dese Is Nothing AndAlso rs_dese.State > 0 Then rs_dese.Close()
                    ' The context text adds account, partition, num_part, code, device and
                    ' cidevento so the failing event can be traced in the log.
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 2" & txtcuenta_apertura & " - " & txtparticion_apertura & " num_part: " & txtnumpart_apertura & " codigo: " & txtcodigo_apertura & " particion:" & txtdispositivo_apertura & " descrip: " & txtcidevento_apertura)
                End Try
                ' After the out-of-hours fallback, the past-schedule check is skipped even if this
                ' block threw.
                GoTo fin_apertura
            End If

            Try

                ' This is reached only when fuera_apert returned False in the fallback. It mirrors
                ' the past-schedule branch of the user path but uses the cidevento label.
                If pasada_apert(txtcuenta_apertura, txtnumpart_apertura) = True Then

                    rs_dese = New ADODB.RecordsetClass
                    rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_dese.EOF Then

                        If idioma = "English" Then

                            ' Both languages pass the event's own description here, and the label
                            ' is "C - (N)" built from code and names.
                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                       txtdispositivo_apertura, "OPENING HOURS LAST",
                                       txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                       txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                       txtnumero_apertura, "O",
                                        txtnemonico_apertura, txtetiquetaevento_apertura,
                                        txtcategoria_apertura, "", Nothing)
                        Else

                            temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                       txtdispositivo_apertura, "APERTURA PASADA DE HORARIO",
                                       txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                       txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                       txtnumero_apertura, "O",
                                        txtnemonico_apertura, txtetiquetaevento_apertura,
                                        txtcategoria_apertura, "", Nothing)

                        End If

                        If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                        End If

                    Else

                        If idioma = "English" Then

                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "OPENING HOURS LAST", txtdescripcion_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        Else

                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, "APERTURA PASADA DE HORARIO", txtdescripcion_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        End If

                        varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                    End If

                    rs_dese.Close()

                    If idioma = "English" Then

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' In the fallback, the past-schedule notification carries the event's
                        ' description rather than "2".
                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "OPENING HOURS LAST", txtdescripcion_apertura, txtcodigo_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                     txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})
                    Else

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, "APERTURA PASADA DE HORARIO", txtdescripcion_apertura, txtcodigo_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                     txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})
                    End If

                Else

                    ' The event is neither out of hours nor past schedule, so it is stored with
                    ' its own state and description and the cidevento-based user label.
                    rs_dese = New ADODB.RecordsetClass
                    rs_dese.Open("select * from deshabilita_est where numero = '" & Replace(txtnumero_apertura & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_dese.EOF Then

                        temp_dat_id_m5(txtcuenta_apertura, txtparticion_apertura,
                                           txtdispositivo_apertura, txtestado_apertura,
                                           txtdescripcion_apertura, txtcodigo_apertura & " - (" & txtnombres_apertura & ")",
                                           txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                           txtnumero_apertura, "O",
                                           txtnemonico_apertura, txtetiquetaevento_apertura,
                                           txtcategoria_apertura, "", Nothing)

                        ' varios_apertura runs after the pending write whatever it returns.
                        If varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura) = True Then

                        End If

                    Else

                        If idioma = "English" Then

                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, txtestado_apertura, txtdescripcion_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        Else

                            hist_dat_id(txtcuenta_apertura, txtnumpart_apertura, txtcodigo_apertura, txtestado_apertura, txtdescripcion_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtparticion_apertura, txtdispositivo_apertura, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", txtetiquetaevento_apertura, txtcategoria_apertura, Nothing)

                        End If

                        varios_apertura(txtcuenta_apertura, txtnumpart_apertura, txtparticion_apertura, txtdispositivo_apertura)

                    End If

                    rs_dese.Close()

                    ' The plain-event notification passes the event's raw state and description,
                    ' so it needs no language branch.
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String() {txtcuenta_apertura, txtparticion_apertura, txtdispositivo_apertura, txtestado_apertura, txtdescripcion_apertura, txtcodigo_apertura, txtcidevento_apertura & " - (" & txtusuario_apertura & ")", txtnumpart_apertura,
                                                                 txtusuario_apertura, "", "", hay_fuera_apert(0), hay_fuera_apert(1), hay_fuera_apert(2), Nothing})

                End If

            Catch ex As Exception
                Err.Clear()
                If Not rs_dese Is Nothing AndAlso rs_dese.State > 0 Then rs_dese.Close()
                ' This is the third logged context, separate from the first two so the log shows
                ' which stage failed.
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 3" & txtcuenta_apertura & " - " & txtparticion_apertura & " num_part: " & txtnumpart_apertura & " codigo: " & txtcodigo_apertura & " particion:" & txtdispositivo_apertura & " descrip: " & txtcidevento_apertura)
            End Try

' Every path reaches this label: the GoTo after a matched user, the GoTo after the out-of-hours
' fallback, and the fall-through after the last Try. The usuarios recordset is closed here on
' every path that does not throw.
fin_apertura:
            rs_apertura.Close()

        Catch ex As Exception
            ' The recordset is closed only when its State is non-zero, meaning it is open.
            ' Clearing Filter before Close keeps this path from depending on any filter that was
            ' set. The variable is then set to Nothing.
            Err.Clear()
            If Not rs_apertura Is Nothing Then
                If rs_apertura.State > 0 Then
                    rs_apertura.Filter = ""
                    rs_apertura.Close()
                End If

                rs_apertura = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - apertura_CID")
            ' The event-log entry records only the code, while errors_log holds the exception
            ' message.
            eventlog_control.WriteEntry("Module2.5 - apertura_CID " & txtcodigo_apertura)
        End Try

    End Sub

End Module
