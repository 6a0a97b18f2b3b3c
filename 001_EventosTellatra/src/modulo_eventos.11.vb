' Classifies an incoming opening event for an account and partition as after hours, late or
' normal, records it, and starts a notification thread for it. It first looks for a user of that
' account whose identifier matches the event's zone, and labels the event with that user's name.
' If no user matches, the user pass is skipped, or that pass fails before recording, the same
' checks run at account level with descrip as the label. In every branch, a lookup of the event
' number in deshabilita_est decides whether the event goes to temp_dat_id_m2 or to hist_dat_id.
' All queries use the shared connection dbs, and idioma picks English or Spanish text.
Imports System.Data.SqlClient
Imports System.Object
Imports System.Array
Imports System.IO.Ports
Partial Public Class modulo_eventos

    ''' <summary>
    ''' Reads indexes 0 to 15 by position before any Try, so an array shorter than 16 elements
    ''' throws straight to the caller.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m2 As Object())

        Dim numero_cuenta As Object = array_apertura_m2(0)
        Dim numero_particion As Object = array_apertura_m2(1)
        Dim codigo As Object = array_apertura_m2(2)
        Dim sector_zona As Object = array_apertura_m2(3)
        Dim tipo_evento As Object = array_apertura_m2(4)
        Dim tipodesc As Object = array_apertura_m2(5)
        Dim descrip As Object = array_apertura_m2(6)
        Dim hora As Object = array_apertura_m2(7)
        Dim fecha As Object = array_apertura_m2(8)
        Dim id_evento As Object = array_apertura_m2(9)
        Dim protocolo As Object = array_apertura_m2(10)
        Dim texto As Object = array_apertura_m2(11)
        Dim extra As Object = array_apertura_m2(12)
        Dim desborde As Object = array_apertura_m2(13)
        Dim genera_reporte As Object = array_apertura_m2(14)
        Dim id_usr As Object = array_apertura_m2(15)
        Dim rs_usr As ADODB.Recordset = New ADODB.Recordset
        ' Upper bound 3 gives four slots, but only 0 to 2 are set to empty strings; those three go
        ' last in every notification array.
        Dim tabla_adicionales(3) As String
        tabla_adicionales(0) = ""
        tabla_adicionales(1) = ""
        tabla_adicionales(2) = ""

        ' Unassigned until a branch opens it. Every cleanup tests it for Nothing first, because
        ' the handler after the user loop can run before any lookup created it.
        Dim rs_ev As ADODB.Recordset
        ' Set once the matched user's event has been written by either writer. The handler after
        ' the loop reads it to decide whether the account-level pass may still run and write the
        ' event again.
        Dim evento_registrado As Boolean = False
        Try
            ' And evaluates both sides. A zone for which Val returns 0, such as "0" or "000", is
            ' replaced by the user id. With sector_zona "0" and id_usr 7, both the matching and
            ' the labels use zone 7.
            If Val(sector_zona) = 0 And id_usr > 0 Then sector_zona = id_usr

            ' Replaces the Recordset created at declaration before opening it. The query reads
            ' every user row for the account and partition, read-only.
            rs_usr = New ADODB.Recordset
            ' Quotes are doubled so the values stay inside the SQL string literals.
            rs_usr.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(numero_cuenta), "'", "''") & "' and num_part = '" & Replace(CStr(numero_particion), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' A genera_reporte shorter than three characters, including Nothing or an empty
                ' string (both length 0), allows the per-user pass. Three or more characters skip
                ' straight to the account-level checks.
                If Len(genera_reporte) < 3 Then
                    ' When verifica_evento returns False, the user loop is skipped, but the
                    ' account-level checks below still classify and record the event.
                    If verifica_evento(codigo, tipo_evento) Then


                        ' Walks the account's users in recordset order and handles only the first
                        ' one that us_zn1_id accepts for the zone. Later users are never examined.
                        Do While Not rs_usr.EOF
                            ' us_zn1_id gets the user's usr field as text, plus the zone, which
                            ' may already have been replaced by id_usr.
                            If us_zn1_id(rs_usr.Fields("usr").Value.ToString, sector_zona) Then


                                ' fuera_apert is tested before pasada_apert. When both would be
                                ' true, the event is labelled after hours and the late check never
                                ' runs.
                                If fuera_apert(numero_cuenta, numero_particion) Then


                                    Try
                                        rs_ev = New ADODB.Recordset
                                        ' A row for this event number in deshabilita_est sends the
                                        ' event to hist_dat_id with an automatic-dispatch note. No
                                        ' row sends it to temp_dat_id_m2.
                                        rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If rs_ev.EOF Then
                                            If idioma = "English" Then
                                                ' The 15 values are: account, time, date, label, the
                                                ' fixed type "2" in place of tipodesc, code with
                                                ' protocol in parentheses, user name with zone in
                                                ' parentheses, partition, event id, the literal "O",
                                                ' texto, extra, desborde, an empty string and
                                                ' Nothing.
                                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "OPENING AFTER HOURS", "2", codigo & " - (" & protocolo & ")", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                                            Else
                                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & protocolo & ")", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                                            End If
                                            ' Set before varios_apertura runs, so the event counts
                                            ' as recorded even if that call throws. Here, the
                                            ' inner Catch absorbs such an error anyway.
                                            evento_registrado = True
                                            ' Runs for the same account, partition, time and date
                                            ' after either writer has stored the event.
                                            If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                                            End If
                                        Else
                                            If idioma = "English" Then
                                                ' hist_dat_id takes a 14-value layout unlike
                                                ' temp_dat_id_m2. The values are: account,
                                                ' partition, code without protocol, label, type,
                                                ' name with zone, event time and date, current local
                                                ' time as HH:mm:ss, current date as dd/MM/yyyy, the
                                                ' dispatch note, extra, desborde and Nothing.
                                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "OPENING AFTER HOURS", "2", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                                            Else
                                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "APERTURA FUERA DE HORARIO", "2", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                                            End If
                                            evento_registrado = True
                                            varios_apertura(numero_cuenta, numero_particion, hora, fecha)

                                        End If
                                        ' Closes only when State is above 0, so a lookup whose
                                        ' Open failed is not closed a second time.
                                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                                    Catch ex As Exception
                                        ' Errors from the lookup, from either writer or from
                                        ' varios_apertura are cleared without logging, and the
                                        ' notification thread below still starts.
                                        Err.Clear()
                                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                                    Finally
                                        ' Cleared so that later cleanups, which test for Nothing,
                                        ' skip this already-closed recordset.
                                        rs_ev = Nothing
                                    End Try


                                    If idioma = "English" Then
                                        ' Each notification runs on a new thread stored in the
                                        ' shared field thread_sms_whats, which is overwritten
                                        ' without waiting for an earlier thread. Its 15 values
                                        ' carry the code without protocol, the zone again as the
                                        ' ninth value, two empty strings and the three
                                        ' tabla_adicionales entries.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "OPENING AFTER HOURS", "2", codigo, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "APERTURA FUERA DE HORARIO", "2", codigo, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                                    End If


                                ElseIf pasada_apert(numero_cuenta, numero_particion) Then


                                    ' This branch has no Try of its own. An error here goes to the
                                    ' handler after the loop, which logs it and, unless the event
                                    ' was already recorded, continues to the account-level checks.
                                    rs_ev = New ADODB.Recordset
                                    ' Unlike the after-hours branch, this lookup and the writes
                                    ' below are unwrapped. The recordset is closed further down
                                    ' only when nothing threw.
                                    rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_ev.EOF Then


                                        If idioma = "English" Then
                                            ' The late label keeps the event's own tipodesc,
                                            ' whereas the after-hours label forces "2".
                                            temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "OPENING HOURS LAST", tipodesc, codigo & " - (" & protocolo & ")", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                                        Else
                                            temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "APERTURA PASADA DE HORARIO", tipodesc, codigo & " - (" & protocolo & ")", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                                        End If
                                        ' With the flag set here, an exception from
                                        ' varios_apertura or the thread start sends the after-loop
                                        ' handler straight to salida. No account-level record and
                                        ' no notification follow.
                                        evento_registrado = True
                                        If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                                        End If


                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "OPENING HOURS LAST", tipodesc, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                                        Else
                                            hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "APERTURA PASADA DE HORARIO", tipodesc, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                                        End If
                                        evento_registrado = True
                                        varios_apertura(numero_cuenta, numero_particion, hora, fecha)
                                    End If
                                    ' Plain Close with no State check. It is reached only after
                                    ' Open succeeded.
                                    rs_ev.Close()

                                    If idioma = "English" Then
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The late notification in the user pass sends "2" as its
                                        ' fifth value, as the after-hours one does, not tipodesc.
                                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "OPENING HOURS LAST", "2", codigo, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "APERTURA PASADA DE HORARIO", "2", codigo, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                                    End If

                                Else


                                    Try
                                        rs_ev = New ADODB.Recordset
                                        rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If rs_ev.EOF Then
                                            ' Normal opening: the event keeps its incoming
                                            ' tipo_evento and tipodesc. No fixed label text is
                                            ' written, so this call has a single language form.
                                            temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, tipo_evento, tipodesc, codigo & " - (" & protocolo & ")", rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})

                                            evento_registrado = True
                                            If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                                            End If
                                        Else
                                            If idioma = "English" Then
                                                ' Only the history write branches on idioma here,
                                                ' because its dispatch note is language-specific.
                                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, tipo_evento, tipodesc, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                                            Else
                                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, tipo_evento, tipodesc, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                                            End If
                                            evento_registrado = True
                                            varios_apertura(numero_cuenta, numero_particion, hora, fecha)

                                        End If
                                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                                    Catch ex As Exception
                                        ' As in the after-hours branch, the error is cleared
                                        ' unlogged, and the notification below still starts.
                                        Err.Clear()
                                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                                    Finally
                                        rs_ev = Nothing
                                    End Try

                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' Carries tipo_evento and tipodesc unchanged, with the user
                                    ' name and zone as label.
                                    thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, tipo_evento, tipodesc, codigo, rs_usr.Fields("nombre").Value.ToString & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})

                                End If

                                ' Leaves the loop and skips every account-level check once the
                                ' matched user's branch has run, even if an inner Catch cleared an
                                ' error before anything was written.
                                GoTo salida
                            End If
                            ' Reached only for users that the zone check rejects. At EOF the loop
                            ' ends and control drops to the account-level checks.
                            rs_usr.MoveNext()
                        Loop

                    End If

                End If
            Catch ex As Exception
                ' The error is logged and swallowed, and unless the user's event was already
                ' recorded, control falls through to the account-level checks below.
                Err.Clear()
                ' rs_ev can still be open here when the late branch failed between its Open and
                ' Close.
                If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                ' Tag "aperturaCID 1" marks failures in the user pass. Tags 2 and 3 below mark the
                ' account-level after-hours part and the late/normal part.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 1" & numero_cuenta & " - " & hora & " num_part: " & numero_particion & " codigo: " & codigo & " particion:" & fecha & " descrip: " & descrip)
                If evento_registrado Then GoTo salida
            End Try

            ' Reached when no user matched, when genera_reporte has three or more characters, when
            ' verifica_evento rejected the event, or when the user pass threw before the matched
            ' user's event was recorded. The same after-hours, late and normal rules apply, but the
            ' label uses descrip instead of the user's name.
            If fuera_apert(numero_cuenta, numero_particion) Then

                ' The inner Try swallows lookup and write errors, so this outer one only sees
                ' errors from starting the notification. Either way control jumps to salida. An
                ' exception from fuera_apert itself, evaluated before this Try, goes to the
                ' outermost handler.
                Try
                    Try
                        rs_ev = New ADODB.Recordset
                        ' Same deshabilita_est lookup as in the user pass, now for an event with
                        ' no matched user.
                        rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_ev.EOF Then
                            If idioma = "English" Then
                                ' Same 15-value layout as the user pass, with descrip and the zone
                                ' in the name position. evento_registrado is no longer set,
                                ' because nothing after this point reads it.
                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "OPENING AFTER HOURS", "2", codigo & " - (" & protocolo & ")", descrip & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                            Else
                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & protocolo & ")", descrip & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                            End If
                            If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                            End If
                        Else
                            If idioma = "English" Then
                                ' Same 14-value history layout, with descrip in place of the user
                                ' name.
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "OPENING AFTER HOURS", "2", descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                            Else
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "APERTURA FUERA DE HORARIO", "2", descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                            End If

                            ' Called in both outcomes, as in the user pass, after the event is
                            ' written.
                            varios_apertura(numero_cuenta, numero_particion, hora, fecha)
                        End If
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Catch ex As Exception
                        ' Cleared unlogged. The after-hours notification below still starts.
                        Err.Clear()
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Finally
                        rs_ev = Nothing
                    End Try

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Account-level after-hours notification, with the same fixed type "2" and
                        ' descrip as label.
                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "OPENING AFTER HOURS", "2", codigo, descrip & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "APERTURA FUERA DE HORARIO", "2", codigo, descrip & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                    End If
                    ' Ends the after-hours case so that pasada_apert and the normal path are never
                    ' evaluated for this event.
                    GoTo salida
                Catch exe As Exception
                    Err.Clear()
                    errors_log(exe.Message, "Servicio Eventos - Module2.2 - aperturaCID 2" & numero_cuenta & " - " & hora & " num_part: " & numero_particion & " codigo: " & codigo & " particion:" & fecha & " descrip: " & descrip)
                    GoTo salida
                End Try

            End If

            ' Wraps the late and normal cases. An error from pasada_apert or from a notification
            ' start is logged under "aperturaCID 3", and control still reaches salida.
            Try
                ' Reached only when fuera_apert returned False, so after hours takes priority over
                ' late here, as in the user pass.
                If pasada_apert(numero_cuenta, numero_particion) Then


                    Try
                        rs_ev = New ADODB.Recordset
                        rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_ev.EOF Then

                            If idioma = "English" Then
                                ' Late label with the event's tipodesc and descrip as name.
                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "OPENING HOURS LAST", tipodesc, codigo & " - (" & protocolo & ")", descrip & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                            Else
                                temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, "APERTURA PASADA DE HORARIO", tipodesc, codigo & " - (" & protocolo & ")", descrip & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                            End If
                            If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                            End If

                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "OPENING HOURS LAST", tipodesc, descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                            Else
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, "APERTURA PASADA DE HORARIO", tipodesc, descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                            End If
                            varios_apertura(numero_cuenta, numero_particion, hora, fecha)
                        End If
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Catch ex As Exception
                        ' Lookup and write errors are again cleared unlogged before the
                        ' notification starts.
                        Err.Clear()
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Finally
                        rs_ev = Nothing
                    End Try

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' At account level, the late notification carries tipodesc as its fifth
                        ' value, whereas the user pass sends "2".
                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "OPENING HOURS LAST", tipodesc, codigo, descrip & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, "APERTURA PASADA DE HORARIO", tipodesc, codigo, descrip & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})
                    End If

                Else


                    Try
                        rs_ev = New ADODB.Recordset
                        rs_ev.Open("select * from deshabilita_est where numero = '" & Replace(CStr(id_evento), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_ev.EOF Then
                            ' Normal opening at account level: incoming tipo_evento and tipodesc,
                            ' with descrip and the zone as label.
                            temp_dat_id_m2(New String() {numero_cuenta, hora, fecha, tipo_evento, tipodesc, codigo & " - (" & protocolo & ")", descrip & " - (" & sector_zona & ")", numero_particion, id_evento, "O", texto, extra, desborde, "", Nothing})
                            If varios_apertura(numero_cuenta, numero_particion, hora, fecha) Then

                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, tipo_evento, tipodesc, descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", extra, desborde, Nothing})
                            Else
                                hist_dat_id(New String() {numero_cuenta, numero_particion, codigo, tipo_evento, tipodesc, descrip & " - (" & sector_zona & ")", hora, fecha, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", extra, desborde, Nothing})
                            End If
                            ' As in every branch, varios_apertura runs after the history write.
                            varios_apertura(numero_cuenta, numero_particion, hora, fecha)

                        End If
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Catch ex As Exception
                        ' Same silent clearing; the notification below still goes out.
                        Err.Clear()
                        If Not rs_ev Is Nothing Then If rs_ev.State > 0 Then rs_ev.Close()
                    Finally
                        rs_ev = Nothing
                    End Try

                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    ' Normal notification at account level, with no language branch because no
                    ' fixed label is sent.
                    thread_sms_whats.Start(New String() {numero_cuenta, hora, fecha, tipo_evento, tipodesc, codigo, descrip & " - (" & sector_zona & ")", numero_particion, sector_zona, "", "", tabla_adicionales(0), tabla_adicionales(1), tabla_adicionales(2), Nothing})


                End If
            Catch ex As Exception
                Err.Clear()
                ' Logged but not rethrown, so control continues to salida and the user recordset
                ' is closed there.
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 3" & numero_cuenta & " - " & hora & " num_part: " & numero_particion & " codigo: " & codigo & " particion:" & fecha & " descrip: " & descrip)
            End Try

' Each path that stays inside the outermost Try ends here, where the user recordset is closed if
' still open.
salida:

            If Not rs_usr Is Nothing Then
                If rs_usr.State > 0 Then rs_usr.Close()
            End If

        Catch ex As Exception
            ' Reached for failures outside the inner handlers, such as the user query, the zone
            ' substitution, fuera_apert at account level, or the close at salida.
            Err.Clear()
            If Not rs_usr Is Nothing Then
                If rs_usr.State > 0 Then
                    rs_usr.Filter = ""
                    rs_usr.Close()
                End If
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - apertura_CID")
            ' Only this outermost handler also writes a short entry with the event code to
            ' eventlog_control, besides the error log.
            eventlog_control.WriteEntry("Module2.2 - apertura_CID " & codigo)

        Finally
            ' Drops the reference on every path, after salida or the handler has closed the
            ' recordset.
            rs_usr = Nothing
        End Try
    End Sub

End Class
