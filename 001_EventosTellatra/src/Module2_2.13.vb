Partial Module Module2_2


    ''' <summary>
    ''' Handles one closing (arming) report whose fields arrive by position in a 16-element array.
    ''' It scans the account's users for one matching the area; on the first match it records the
    ''' event under that user's name, runs varios_cierre and starts the notification thread, then
    ''' jumps to the exit label. When no user matches, when matching is skipped, or when the
    ''' matching block throws, control falls through to a second block that does the same work using
    ''' usuario_sr from the report instead of a table name.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m2 As Object())

        ' Each local takes the element at a fixed index and is inferred as Object, so later
        ' comparisons and concatenations are late-bound; a shorter array raises IndexOutOfRange,
        ' which the outer Catch logs.
        Dim cuenta_sr = array_cierre_cid_m2(0)
        Dim num_part_sr = array_cierre_cid_m2(1)
        Dim codigo_sr = array_cierre_cid_m2(2)
        Dim area_sr = array_cierre_cid_m2(3)
        Dim descrip_sr = array_cierre_cid_m2(4)
        Dim DES_HIST = array_cierre_cid_m2(5)
        Dim usuario_sr = array_cierre_cid_m2(6)
        Dim evento_sr = array_cierre_cid_m2(7)
        Dim particion_sr = array_cierre_cid_m2(8)
        Dim numero_sr = array_cierre_cid_m2(9)
        Dim USUARIO_HIST = array_cierre_cid_m2(10)
        Dim DOMICILIO_USUARIO = array_cierre_cid_m2(11)
        Dim LOCALIDAD_USUARIO = array_cierre_cid_m2(12)
        Dim CONTACTO_USUARIO = array_cierre_cid_m2(13)
        Dim area_act_pnl = array_cierre_cid_m2(14)
        ' SEC_ID is only read by the numeric test below, where it stands in for a missing area.
        Dim SEC_ID = array_cierre_cid_m2(15)

        Dim tabla_usr As New ADODB.Recordset
        Dim tabla_desh_est As ADODB.Recordset
        ' Declared with upper bound 3, so it has four slots; only slots 0 to 2 are set and passed
        ' on, and nothing in this method fills them with anything but empty strings.
        Dim array_notify_thde(3) As String

        array_notify_thde(0) = ""
        array_notify_thde(1) = ""
        array_notify_thde(2) = ""

        Try

            ' Val returns 0 for "", "0" or text without a leading number, so for example area_sr
            ' "" with SEC_ID 5 becomes area 5, while area_sr "2" is kept whatever SEC_ID is; And
            ' does not short-circuit, so both sides are always evaluated.
            If Val(area_sr) = 0 And SEC_ID > 0 Then

                area_sr = SEC_ID

            End If

            ' comando_cierre binds the account and partition number to the two placeholders; no
            ' connection is passed because the command already carries dbs.
            tabla_usr.Open(comando_cierre("select * from usuarios where cuenta_mst = ? and num_part = ?", New Object() {cuenta_sr, num_part_sr}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' An exception anywhere in this block is logged below and then execution continues
            ' into the fallback block, so a failure part-way through a matched user can still be
            ' followed by a second record and a second dispatch.
            Try

                ' User matching is attempted only when the panel-area value is shorter than three
                ' characters; Len of Nothing is 0, so a missing value also qualifies.
                If Len(area_act_pnl) < 3 Then

                    ' When verifica_evento does not return True the loop is skipped and the
                    ' fallback block handles the event.
                    If verifica_evento(codigo_sr, descrip_sr) = True Then

                        ' Rows are checked in recordset order and only the first user accepted by
                        ' us_zn1_id is used, because the match branch leaves the loop through the
                        ' GoTo.
                        Do Until tabla_usr.EOF


                            ' A DBNull usr field becomes "" through ToString before the zone
                            ' check.
                            If us_zn1_id(tabla_usr.Fields("usr").Value.ToString, area_sr) = True Then

                                tabla_desh_est = New ADODB.Recordset
                                ' A row in deshabilita_est for this number sends the event to
                                ' history via hist_dat_id; no row (EOF) records it as a pending
                                ' alarm via temp_dat_id_m2.
                                tabla_desh_est.Open(comando_cierre("select * from deshabilita_est where numero = ?", New Object() {numero_sr}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If tabla_desh_est.EOF Then


                                    Try

                                        ' pasada_cierre only decides the description text: True
                                        ' replaces descrip_sr with the late-closing message, False
                                        ' keeps the panel's own description.
                                        If pasada_cierre(cuenta_sr, num_part_sr) = True Then

                                            ' Any idioma value other than exactly "English" gets
                                            ' the Spanish text.
                                            If idioma = "English" Then

                                                ' The code field is built as code plus history user,
                                                ' e.g. "401" and "3" give "401 - (3)"; the name
                                                ' field is the table's nombre plus area, e.g.
                                                ' "Guard" and area 2 give "Guard - (2)".
                                                temp_dat_id_m2(cuenta_sr, _
                                                        evento_sr, _
                                                        particion_sr, _
                                                        "CLOSING TIME PAST", _
                                                        DES_HIST, _
                                                        codigo_sr & " - (" & USUARIO_HIST & ")", _
                                                        tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                        num_part_sr, _
                                                        numero_sr, _
                                                        "C", _
                                                        DOMICILIO_USUARIO, _
                                                        LOCALIDAD_USUARIO, _
                                                        CONTACTO_USUARIO, "", _
                                                        Nothing)

                                            Else

                                                temp_dat_id_m2(cuenta_sr, _
                                                        evento_sr, _
                                                        particion_sr, _
                                                        "CIERRE PASADO DE HORARIO", _
                                                        DES_HIST, _
                                                        codigo_sr & " - (" & USUARIO_HIST & ")", _
                                                        tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                        num_part_sr, _
                                                        numero_sr, _
                                                        "C", _
                                                        DOMICILIO_USUARIO, _
                                                        LOCALIDAD_USUARIO, _
                                                        CONTACTO_USUARIO, "", _
                                                        Nothing)

                                            End If

                                        Else

                                            ' On-time closing in the pending path passes
                                            ' descrip_sr unchanged, so no language choice is
                                            ' needed here.
                                            temp_dat_id_m2(cuenta_sr, _
                                                evento_sr, _
                                                particion_sr, _
                                                descrip_sr, _
                                                DES_HIST, _
                                                codigo_sr & " - (" & USUARIO_HIST & ")", _
                                                tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                num_part_sr, _
                                                numero_sr, _
                                                "C", _
                                                DOMICILIO_USUARIO, _
                                                LOCALIDAD_USUARIO, _
                                                CONTACTO_USUARIO, "", _
                                                Nothing)

                                        End If
                                    Catch ex As Exception
                                        ' Err.Clear resets the legacy Err object; the failure is
                                        ' only logged, and varios_cierre below still runs.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    ' varios_cierre sits in its own Try so that its failure cannot
                                    ' stop the deshabilita recordset from closing or the
                                    ' notification thread from starting.
                                    Try

                                        varios_cierre(cuenta_sr, _
                                                        num_part_sr, _
                                                        evento_sr, _
                                                        particion_sr)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else

                                    Try
                                        ' History path: the same lateness test, but every outcome
                                        ' also carries a language-specific automatic-dispatch
                                        ' note, so the language branch appears in both cases.
                                        If pasada_cierre(cuenta_sr, num_part_sr) = True Then

                                            If idioma = "English" Then

                                                ' Time is formatted as 24-hour hours:minutes:seconds
                                                ' and the date as day/month/four-digit year from the
                                                ' local clock; the / and : in the patterns become
                                                ' the current culture's separators.
                                                hist_dat_id(cuenta_sr, _
                                                            num_part_sr, _
                                                            codigo_sr, _
                                                            "CLOSING TIME PAST", _
                                                            DES_HIST, _
                                                            tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                            evento_sr, _
                                                            particion_sr, _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                                            "Automatic Dispatch System - No Procedure Selected Event", _
                                                            LOCALIDAD_USUARIO, _
                                                            CONTACTO_USUARIO, _
                                                            Nothing)

                                            Else

                                                hist_dat_id(cuenta_sr, _
                                                            num_part_sr, _
                                                            codigo_sr, _
                                                            "CIERRE PASADO DE HORARIO", _
                                                            DES_HIST, _
                                                            tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                            evento_sr, _
                                                            particion_sr, _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", _
                                                            LOCALIDAD_USUARIO, _
                                                            CONTACTO_USUARIO, _
                                                            Nothing)

                                            End If

                                        Else

                                            ' On-time closing still splits by language, because
                                            ' only the dispatch note differs while descrip_sr
                                            ' stays the same.
                                            If idioma = "English" Then


                                                hist_dat_id(cuenta_sr, _
                                                            num_part_sr, _
                                                            codigo_sr, _
                                                            descrip_sr, _
                                                            DES_HIST, _
                                                            tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                            evento_sr, _
                                                            particion_sr, _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                                            "Automatic Dispatch System - No Procedure Selected Event", _
                                                            LOCALIDAD_USUARIO, _
                                                            CONTACTO_USUARIO, _
                                                            Nothing)

                                            Else


                                                hist_dat_id(cuenta_sr, _
                                                            num_part_sr, _
                                                            codigo_sr, _
                                                            descrip_sr, _
                                                            DES_HIST, _
                                                            tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                            evento_sr, _
                                                            particion_sr, _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                                            Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", _
                                                            LOCALIDAD_USUARIO, _
                                                            CONTACTO_USUARIO, _
                                                            Nothing)

                                            End If

                                        End If

                                    Catch ex As Exception
                                        ' Logged the same way as the pending path, and processing
                                        ' continues to varios_cierre.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try

                                        varios_cierre(cuenta_sr, _
                                                        num_part_sr, _
                                                        evento_sr, _
                                                        particion_sr)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                    End Try


                                End If

                                ' Closed before dispatch; it was opened inside this branch, and
                                ' the GoTo below skips the fallback block's own recordset.
                                tabla_desh_est.Close()

                                ' thread_sms_whats is a module-level field, so every call
                                ' overwrites the reference with a new thread; the method does not
                                ' wait for the thread to finish.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)

                                ' The 15 strings go to verifica_group_sms_mail_notify by position:
                                ' account, event, partition, description, history description,
                                ' code, display name, partition number, area, two empty slots, the
                                ' three notify slots and a final Nothing; the Object values are
                                ' converted to String here.
                                thread_sms_whats.Start(New String() {cuenta_sr, _
                                                                     evento_sr, _
                                                                     particion_sr, _
                                                                     descrip_sr, _
                                                                     DES_HIST, _
                                                                     codigo_sr, _
                                                                     tabla_usr.Fields("nombre").Value.ToString & " - (" & area_sr & ")", _
                                                                     num_part_sr, _
                                                                     area_sr, _
                                                                    "", _
                                                                    "", _
                                                                    array_notify_thde(0), array_notify_thde(1), array_notify_thde(2), _
                                                                    Nothing})


                                ' Skips the fallback block so a matched user produces exactly one
                                ' record, one varios_cierre call and one dispatch.
                                GoTo exit_flag_evanuncio

                            End If

                            ' Advanced only for rejected users; a matched user leaves the loop
                            ' through the GoTo.
                            tabla_usr.MoveNext()

                        Loop

                    End If


                End If

            Catch ex As Exception
                ' The log text carries account, event, partition number, code and partition, with
                ' usuario_sr after the "descrip:" label.
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_m2 - " & _
                           cuenta_sr & " - " & _
                           evento_sr & " num_part: " & num_part_sr & _
                           " codigo: " & codigo_sr & _
                           " particion:" & particion_sr & _
                           " descrip: " & usuario_sr)
            End Try

            ' Fallback block, reached whenever no matched-user branch jumped to the exit label; it
            ' mirrors that branch but names the event after usuario_sr from the report.
            tabla_desh_est = New ADODB.Recordset
            tabla_desh_est.Open(comando_cierre("select * from deshabilita_est where numero = ?", New Object() {numero_sr}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Same split as the matched branch: no deshabilita_est row gives a pending alarm, an
            ' existing row gives a history entry.
            If tabla_desh_est.EOF Then

                Try

                    ' Lateness again only swaps the description for the localized late-closing
                    ' text.
                    If pasada_cierre(cuenta_sr, num_part_sr) = True Then

                        If idioma = "English" Then

                            ' Display name here is usuario_sr plus area, e.g. "7" with area 2
                            ' gives "7 - (2)".
                            temp_dat_id_m2(cuenta_sr, _
                                    evento_sr, _
                                    particion_sr, _
                                    "CLOSING TIME PAST", _
                                    DES_HIST, _
                                    codigo_sr & " - (" & USUARIO_HIST & ")", _
                                    usuario_sr & " - (" & area_sr & ")", _
                                    num_part_sr, _
                                    numero_sr, _
                                    "C", _
                                    DOMICILIO_USUARIO, _
                                    LOCALIDAD_USUARIO, _
                                    CONTACTO_USUARIO, "", _
                                    Nothing)

                        Else

                            temp_dat_id_m2(cuenta_sr, _
                                    evento_sr, _
                                    particion_sr, _
                                    "CIERRE PASADO DE HORARIO", _
                                    DES_HIST, _
                                    codigo_sr & " - (" & USUARIO_HIST & ")", _
                                    usuario_sr & " - (" & area_sr & ")", _
                                    num_part_sr, _
                                    numero_sr, _
                                    "C", _
                                    DOMICILIO_USUARIO, _
                                    LOCALIDAD_USUARIO, _
                                    CONTACTO_USUARIO, "", _
                                    Nothing)

                        End If

                    Else

                        ' On-time closing keeps descrip_sr, as in the matched branch.
                        temp_dat_id_m2(cuenta_sr, _
                                evento_sr, _
                                particion_sr, _
                                descrip_sr, _
                                DES_HIST, _
                                codigo_sr & " - (" & USUARIO_HIST & ")", _
                                usuario_sr & " - (" & area_sr & ")", _
                                num_part_sr, _
                                numero_sr, _
                                "C", _
                                DOMICILIO_USUARIO, _
                                LOCALIDAD_USUARIO, _
                                CONTACTO_USUARIO, "", _
                                Nothing)

                    End If

                Catch ex As Exception
                    Err.Clear()
                    ' Log context is added so the failing account and event can be identified from
                    ' the error log.
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & _
                   cuenta_sr & " - " & _
                   evento_sr & " num_part: " & _
                   num_part_sr & " codigo: " & _
                   codigo_sr & " particion:" & _
                   particion_sr & " descrip: " & _
                   usuario_sr)
                End Try

                Try

                    ' Runs even when the record above failed, because the preceding Catch only
                    ' logs.
                    varios_cierre(cuenta_sr, _
                                    num_part_sr, _
                                    evento_sr, _
                                    particion_sr)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & _
                   cuenta_sr & " - " & _
                   evento_sr & " num_part: " & _
                  num_part_sr & " codigo: " & _
                   codigo_sr & " particion:" & _
                   particion_sr & " descrip: " & _
                  usuario_sr)
                End Try

            Else

                Try

                    ' History path of the fallback, using usuario_sr in place of the table name.
                    If pasada_cierre(cuenta_sr, num_part_sr) = True Then

                        If idioma = "English" Then

                            hist_dat_id(cuenta_sr, _
                                        num_part_sr, _
                                        codigo_sr, _
                                        "CLOSING TIME PAST", _
                                        DES_HIST, _
                                        usuario_sr & " - (" & area_sr & ")", _
                                        evento_sr, _
                                        particion_sr, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                        Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                        "Automatic Dispatch System - No Procedure Selected Event", _
                                        LOCALIDAD_USUARIO, _
                                        CONTACTO_USUARIO, _
                                        Nothing)

                        Else

                            ' The Spanish variant differs only in the late-closing text and the
                            ' dispatch note.
                            hist_dat_id(cuenta_sr, _
                                        num_part_sr, _
                                        codigo_sr, _
                                        "CIERRE PASADO DE HORARIO", _
                                        DES_HIST, _
                                        usuario_sr & " - (" & area_sr & ")", _
                                        evento_sr, _
                                        particion_sr, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                        Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                        "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", _
                                        LOCALIDAD_USUARIO, _
                                        CONTACTO_USUARIO, _
                                        Nothing)

                        End If

                    Else

                        If idioma = "English" Then

                            ' On-time history entries keep descrip_sr and still choose the
                            ' dispatch note by language.
                            hist_dat_id(cuenta_sr, _
                                        num_part_sr, _
                                        codigo_sr, _
                                        descrip_sr, _
                                        DES_HIST, _
                                        usuario_sr & " - (" & area_sr & ")", _
                                        evento_sr, _
                                        particion_sr, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                        Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                        "Automatic Dispatch System - No Procedure Selected Event", _
                                        LOCALIDAD_USUARIO, _
                                        CONTACTO_USUARIO, _
                                        Nothing)

                        Else

                            hist_dat_id(cuenta_sr, _
                                        num_part_sr, _
                                        codigo_sr, _
                                        descrip_sr, _
                                        DES_HIST, _
                                        usuario_sr & " - (" & area_sr & ")", _
                                        evento_sr, _
                                        particion_sr, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), _
                                        Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                                        "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", _
                                        LOCALIDAD_USUARIO, _
                                        CONTACTO_USUARIO, _
                                        Nothing)

                        End If

                    End If

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & _
                           cuenta_sr & " - " & _
                           evento_sr & " num_part: " & _
                           num_part_sr & " codigo: " & _
                           codigo_sr & " particion:" & _
                           particion_sr & " descrip: " & _
                           usuario_sr)
                End Try

                Try

                    ' Closing tasks run here as well, so every path that reaches this point calls
                    ' varios_cierre exactly once.
                    varios_cierre(cuenta_sr, _
                              num_part_sr, _
                              evento_sr, _
                              particion_sr)

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & _
                           cuenta_sr & " - " & _
                           evento_sr & " num_part: " & _
                          num_part_sr & " codigo: " & _
                           codigo_sr & " particion:" & _
                           particion_sr & " descrip: " & _
                          usuario_sr)
                End Try

            End If


            ' The fallback's recordset is closed before the notification thread starts.
            tabla_desh_est.Close()

            ' Starts the dispatch with the same 15-slot layout, carrying usuario_sr in the
            ' display-name slot.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)

            thread_sms_whats.Start(New String() {cuenta_sr, _
                                                 evento_sr, _
                                                 particion_sr, _
                                                 descrip_sr, _
                                                 DES_HIST, _
                                                 codigo_sr, _
                                                 usuario_sr & " - (" & area_sr & ")", _
                                                 num_part_sr, _
                                                 area_sr, _
                                                 "", _
                                                 "", _
                                                 array_notify_thde(0), array_notify_thde(1), array_notify_thde(2), _
                                                 Nothing})

' Reached both by the GoTo after a matched user and by falling through after the fallback block.
exit_flag_evanuncio:

            ' The users recordset is closed on both normal routes.
            tabla_usr.Close()

        Catch ex As Exception
            ' Catches failures outside the inner Try blocks, such as opening either recordset or
            ' starting the thread.
            Err.Clear()

            If tabla_usr IsNot Nothing Then
                ' State greater than zero means the recordset is open, so Close is called only
                ' then; the Filter is cleared first and the reference is released.
                If tabla_usr.State > 0 Then
                    tabla_usr.Filter = ""
                    tabla_usr.Close()
                End If
                tabla_usr = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Cierre_CID - " & _
                       cuenta_sr & " - " & _
                       evento_sr & " num_part: " & num_part_sr & _
                       " codigo: " & codigo_sr & _
                       " particion:" & particion_sr & _
                       " descrip: " & usuario_sr)

            ' Also writes the event code to the Windows event log, so failures show up outside the
            ' service's own error log.
            eventlog_control.WriteEntry("Module2.2 - Cierre_CID " & codigo_sr)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a command on the shared dbs connection whose placeholders are bound positionally, so
    ''' callers pass values in the same order as the ? marks.
    ''' </summary>
    Private Function comando_cierre(ByVal sql As String, ByVal valores As Object()) As ADODB.Command

        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = sql

        ' Each value becomes an unnamed input parameter of type adVarWChar with size 255; valor &
        ' "" turns Nothing into "", and an empty array appends no parameters.
        For Each valor In valores
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, valor & ""))
        Next

        Return comando

    End Function

End Module
