' Handles an opening event for one account and partition: it looks up the account's users, takes
' the first one whose zone check passes, and records the event in history under one of three
' labels, chosen by fuera_apert, then pasada_apert, else the event's own type. After each history
' write it calls varios_apertura and starts a background thread running
' verifica_group_sms_mail_notify with a string array describing the event. If no user qualifies,
' the report field is too long or the event check fails, the same three-way choice is made with
' the event description in place of the user name. Labels and dispatch text are in English or
' Spanish depending on the shared idioma setting. Errors are passed to errors_log rather than
' raised.
Imports ADODB
Imports System.Threading
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Reflection
Imports Microsoft.Win32

Partial Module Module2_1

    ''' <summary>
    ''' Takes a single object array so that the whole event fits in one argument; it expects at
    ''' least 15 elements in the fixed order unpacked below, and a shorter array throws before the
    ''' Try blocks.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m1_nt_m1_m1 As Object())

        ' Each element stays typed as Object, so the later comparisons and concatenations are
        ' resolved at run time rather than checked at compile time.
        Dim codigo_SIA_ap_nt_m1 = array_apertura_m1_nt_m1_m1(0)
        Dim num_part_ap_nt_m1 = array_apertura_m1_nt_m1_m1(1)
        Dim myTipo_ap_nt_m1 = array_apertura_m1_nt_m1_m1(2)
        Dim cod_zona_ap_nt_m1 = array_apertura_m1_nt_m1_m1(3)
        Dim tipoevento_ap_nt_m1 = array_apertura_m1_nt_m1_m1(4)
        Dim MyCodigo_ap_nt_m1 = array_apertura_m1_nt_m1_m1(5)
        Dim descrip_ap_nt_m1 = array_apertura_m1_nt_m1_m1(6)
        Dim myMacFld_ap_nt_m1 = array_apertura_m1_nt_m1_m1(7)
        Dim mypart_ap_nt_m1 = array_apertura_m1_nt_m1_m1(8)
        Dim nummae_ap_nt_m1 = array_apertura_m1_nt_m1_m1(9)
        Dim RcvTime_ap_nt_m1 = array_apertura_m1_nt_m1_m1(10)
        Dim numsec_ap_nt_m1 = array_apertura_m1_nt_m1_m1(11)
        Dim orpt1_ap_nt_m1 = array_apertura_m1_nt_m1_m1(12)
        Dim reporte_ap_nt_m1 = array_apertura_m1_nt_m1_m1(13)
        ' Used only as a replacement zone code when the event arrives without a usable one.
        Dim bytesfijados_ap_nt_m1 = array_apertura_m1_nt_m1_m1(14)

        Dim rsAP As ADODB.Recordset
        rsAP = New ADODB.Recordset()
        ' Declared with upper bound 3, so it holds four slots; only slots 0 to 2 are set, and they
        ' go out blank as positions 11 to 13 of every notification payload.
        Dim msg_eememosms_ap_nt_m1(3) As String
        msg_eememosms_ap_nt_m1(0) = ""
        msg_eememosms_ap_nt_m1(1) = ""
        msg_eememosms_ap_nt_m1(2) = ""
        ' Becomes True as soon as a matched user's history row is written; the first catch block
        ' reads it to decide whether the fallback still runs.
        Dim registrado_ap_nt_m1 As Boolean = False
        Try
            ' Val returns 0 for an empty or non-numeric zone as well as for "000". For example, a
            ' zone of "000" with bytesfijados 5 becomes zone 5, which is then used in the zone
            ' check and in every label.
            If Val(cod_zona_ap_nt_m1) = 0 And bytesfijados_ap_nt_m1 > 0 Then
                cod_zona_ap_nt_m1 = bytesfijados_ap_nt_m1
            End If
            ' Doubling single quotes keeps values that contain apostrophes from breaking the SQL
            ' string. Appending "" turns a Nothing value into an empty string before Replace runs.
            ' The recordset is read-only and is only walked forward.
            rsAP.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_ap_nt_m1 & "", "'", "''") & "' and num_part = '" & Replace(num_part_ap_nt_m1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Len of Nothing is 0, so a missing report still takes the per-user path; a report
                ' of three or more characters skips straight to the fallback.
                If Len(reporte_ap_nt_m1) < 3 Then
                    If verifica_evento(myTipo_ap_nt_m1, tipoevento_ap_nt_m1) = True Then
                        Do While rsAP.EOF = False
                            ' The user rows are tried in the order the query returns them, and the
                            ' first row for which us_zn1_id is True decides the whole event.
                            If us_zn1_id(rsAP("usr").Value.ToString, cod_zona_ap_nt_m1) Then '--------------- SE PROCEDE SI EL EVENTO ES DEL USUARIO O NO
                                ' Order matters: the after-hours check wins over the past-hours
                                ' check, and the plain event type is used only when neither
                                ' applies.
                                If fuera_apert(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1) Then
                                    If idioma = "English" Then
                                        ' In the after-hours case, code "2" replaces MyCodigo. The
                                        ' round trip through ToUniversalTime and ToLocalTime
                                        ' yields local time, which is split into separate time and
                                        ' date strings.
                                        hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "OPENING AFTER HOURS", "2", rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                    Else
                                        hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                    End If
                                    ' Set right after the history write and before varios_apertura
                                    ' and the thread start, so if either of those throws, the
                                    ' catch still jumps past the fallback and the event is not
                                    ' recorded twice.
                                    registrado_ap_nt_m1 = True
                                    varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                                    If idioma = "English" Then
                                        ' thread_sms_whats is shared state declared outside this
                                        ' method; each event overwrites it, and the thread is
                                        ' never joined, so this method returns without waiting for
                                        ' notifications.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' Payload order: account, field, partition, label, code,
                                        ' type, user-with-zone text, num_part, zone, two blank
                                        ' fields, the three blank message slots and a trailing
                                        ' Nothing.
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "OPENING AFTER HOURS", "2", myTipo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", myTipo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                                    End If
                                Else
                                    If pasada_apert(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1) Then
                                        If idioma = "English" Then
                                            ' The past-hours case keeps the event's own MyCodigo
                                            ' instead of the fixed "2" used for after-hours.
                                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "OPENING HOURS LAST", MyCodigo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "APERTURA PASADA DE HORARIO", MyCodigo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                        End If
                                        registrado_ap_nt_m1 = True
                                        varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                                        If idioma = "English" Then
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "OPENING HOURS LAST", MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                                        Else
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "APERTURA PASADA DE HORARIO", MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The label here is the incoming tipoevento, so the
                                            ' English and Spanish calls differ only in the
                                            ' dispatch text.
                                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                                        End If
                                        registrado_ap_nt_m1 = True
                                        varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                                        ' This case has no language branch, because the payload
                                        ' carries tipoevento unchanged and holds no translated
                                        ' text.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, rsAP("nombre").Value.ToString & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                                    End If
                                End If
                                ' Leaves the loop after the first matching user and jumps to the
                                ' label, skipping the fallback block.
                                GoTo salida_ap_nt_m1
                            End If
                            ' When no row passes us_zn1_id, the loop ends at EOF and control falls
                            ' through to the fallback.
                            rsAP.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Clears the legacy Err object so that later code checking Err does not see this
                ' failure.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - codigo_SIA_ap_nt_m1 - " & codigo_SIA_ap_nt_m1 & " - " & myMacFld_ap_nt_m1 & " num_part: " & num_part_ap_nt_m1 & " codigo: " & myTipo_ap_nt_m1 & " particion:" & mypart_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
                ' If nothing was written yet, for example because verifica_evento or us_zn1_id
                ' threw, control drops into the fallback so the event is still recorded.
                If registrado_ap_nt_m1 Then GoTo salida_ap_nt_m1
            End Try

            ' Fallback, reached when reporte has 3 or more characters, verifica_evento returns
            ' False, no row passes us_zn1_id, or the block above threw. It records the same three
            ' cases with descrip in place of the user name. An exception above is only logged, and
            ' this block is skipped once a matched user's history row has been written.
            Try
                ' Each fallback branch repeats the matching per-user branch, with descrip
                ' replacing the name from the nombre column.
                If fuera_apert(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1) Then
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "OPENING AFTER HOURS", "2", descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                    End If
                    ' No flag is set here because nothing after this block depends on whether the
                    ' fallback succeeded.
                    varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "OPENING AFTER HOURS", "2", myTipo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", myTipo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                    End If

                Else
                    If pasada_apert(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1) Then
                        If idioma = "English" Then
                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "OPENING HOURS LAST", MyCodigo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                        Else
                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, "APERTURA PASADA DE HORARIO", MyCodigo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                        End If
                        ' Same order as in the per-user path: history first, then varios_apertura,
                        ' then the notification thread.
                        varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                        If idioma = "English" Then
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "OPENING HOURS LAST", MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                        Else
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, "APERTURA PASADA DE HORARIO", MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                        Else
                            hist_dat_id({codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myTipo_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", myMacFld_ap_nt_m1, mypart_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numsec_ap_nt_m1, orpt1_ap_nt_m1, Nothing})
                        End If
                        ' Like its per-user counterpart, this case starts one thread with no
                        ' language branch.
                        varios_apertura(codigo_SIA_ap_nt_m1, num_part_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m1, myMacFld_ap_nt_m1, mypart_ap_nt_m1, tipoevento_ap_nt_m1, MyCodigo_ap_nt_m1, myTipo_ap_nt_m1, descrip_ap_nt_m1 & " - (" & cod_zona_ap_nt_m1 & ")", num_part_ap_nt_m1, cod_zona_ap_nt_m1, "", "", msg_eememosms_ap_nt_m1(0), msg_eememosms_ap_nt_m1(1), msg_eememosms_ap_nt_m1(2), Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' The context text marks failures from this block apart from those in the per-user
                ' block, so the log shows which stage failed.
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m1 & " - " & myMacFld_ap_nt_m1 & " num_part: " & num_part_ap_nt_m1 & " codigo: " & myTipo_ap_nt_m1 & " particion:" & mypart_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
            End Try
' Both the normal path and the early GoTo exits reach this label, so the recordset is closed once
' on every path that finishes without an outer exception.
salida_ap_nt_m1:
            ' If Open failed earlier, control never reaches here; the outer catch handles that
            ' case instead.
            rsAP.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when Open or Close throws, or when a catch block's own logging fails. The
            ' State check closes the recordset only if it is still open, because closing a
            ' recordset that is not open would throw again.
            If Not (rsAP Is Nothing) Then
                If rsAP.State > 0 Then
                    ' The filter is reset before Close, and the variable is set to Nothing
                    ' afterwards so the COM object can be released.
                    rsAP.Filter = ""
                    rsAP.Close()
                End If
                rsAP = Nothing
            End If
            ' Logged after cleanup, so a failure while building the log message cannot leave the
            ' recordset open.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - " & codigo_SIA_ap_nt_m1 & " - " & myMacFld_ap_nt_m1 & " num_part: " & num_part_ap_nt_m1 & " codigo: " & myTipo_ap_nt_m1 & " particion:" & mypart_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
        End Try
    End Sub


End Module
