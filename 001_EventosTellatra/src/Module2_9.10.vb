Imports System.Math
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Threading
Imports System.DateTime


Partial Module Module2_9

#Region "ADC"
    ''' <summary>
    ''' Runs a parameterized query on the shared connection dbs and opens the result into the
    ''' recordset the caller passes in. The caller must create that recordset first and close it
    ''' afterwards. Each extra argument fills the next "?" placeholder in order, so the number and
    ''' order of valores must match consulta. For example, ("... cuenta_mst = ? and num_part = ?",
    ''' evt, numparticion) binds evt first and numparticion second.
    ''' </summary>
    Private Sub abre_consulta_m9(ByVal rs As ADODB.Recordset, ByVal consulta As String, ByVal ParamArray valores() As Object)
        Dim comando As New ADODB.Command
        comando.let_ActiveConnection(dbs)
        comando.CommandText = consulta
        For Each valor As Object In valores
            ' A Nothing value becomes an empty string, so every parameter is bound as text even
            ' when the caller passes no value.
            Dim texto As String = If(CStr(valor), "")
            ' Every value is sent as an input varchar sized to its own text length, with a floor
            ' of 1 so an empty string still declares a non-zero size; "1234" gets size 4 and ""
            ' gets size 1.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        ' The recordset opens with a dynamic cursor and optimistic locking; the callers here only
        ' test EOF, read fields and move forward.
        rs.Open(comando, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
    End Sub

    ''' <summary>
    ''' Handles one opening event. It chooses a description (after hours, past hours or the event's
    ''' own), stores the event as pending through temp_dat_id_m9 or directly in history through
    ''' hist_dat_id, runs varios_apertura and starts a notification thread. It first tries to credit
    ''' the opening to a user of the account and partition whose zone check passes. Only when no
    ''' such user is found does it fall back to the subscriber name from the input array.
    ''' array_apertura_m9 must hold at least 16 items, read by position 0 to 15.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m9() As Object)
        Dim evt As Object
        Dim numparticion As Object
        Dim codigo As Object
        Dim zona As Object
        Dim descrip As Object
        Dim descripcion_evento As Object
        Dim abonado As Object
        Dim cuenta As Object
        Dim sector As Object
        Dim numret As Object
        Dim rs_abonado As New ADODB.Recordset
        Dim rs_temp_estado As ADODB.Recordset
        Dim evento_registrado As Boolean = False
        Dim teclado_gestor(3) As String
        Dim varios_sms_mail_notify() As String

        ' Positions 0 to 9 of the input array, in order: evt, partition number, event code, zone,
        ' description, event description (used as the level), subscriber name, cuenta, sector and
        ' receiver number.
        evt = array_apertura_m9(0)
        numparticion = array_apertura_m9(1)
        codigo = array_apertura_m9(2)
        zona = array_apertura_m9(3)
        descrip = array_apertura_m9(4)
        descripcion_evento = array_apertura_m9(5)
        abonado = array_apertura_m9(6)
        cuenta = array_apertura_m9(7)
        sector = array_apertura_m9(8)
        numret = array_apertura_m9(9)
        ' Positions 10 to 15 hold numreten, tecreten, ireten, tiporeten, the qualifier and
        ' intento; the first four pass unchanged into the record builders below.
        Dim numreten = array_apertura_m9(10)
        Dim tecreten = array_apertura_m9(11)
        Dim ireten = array_apertura_m9(12)
        Dim tiporeten = array_apertura_m9(13)
        Dim calificador = array_apertura_m9(14)
        Dim intento As Object
        intento = array_apertura_m9(15)
        ' Only the first three slots of teclado_gestor are set, and they are the three placed in
        ' every notification array; here they are always empty strings.
        teclado_gestor(0) = ""
        teclado_gestor(1) = ""
        teclado_gestor(2) = ""

        Try

            ' When Val reads the zone as 0 (which includes empty or non-numeric text) and intento
            ' is positive, intento becomes the zone. So zone "" with intento 3 is treated as zone
            ' 3 in every record and notification built below.
            If Val(zona) = 0 And intento > 0 Then
                zona = intento
            End If

            rs_abonado = New ADODB.Recordset
            ' Loads every user registered for this evt and partition; rs_abonado stays open until
            ' the label cierre or the outer handler closes it.
            abre_consulta_m9(rs_abonado, "select * from usuarios where cuenta_mst = ? and num_part = ?", evt, numparticion)
            Try
                ' A qualifier of three or more characters skips the user search and goes straight
                ' to the fallback block; an empty or missing qualifier has length 0 and passes.
                If Len(calificador) < 3 Then
                    ' The user search also runs only when verifica_evento accepts this code and
                    ' description; otherwise control goes to the fallback block.
                    If verifica_evento(CType(codigo, String), CType(descrip, String)) = True Then
                        ' Users are checked in recordset order, and the first one whose zone check
                        ' passes is the only one used, because its branch ends with GoTo cierre.
                        While rs_abonado.EOF = False
                            ' The usr field must convert to an integer; a non-numeric value
                            ' throws, is logged by the inner handler and leads to the fallback
                            ' block. For a matching user, fuera_apert is tested first and
                            ' pasada_apert only when it returns false, so an opening that meets
                            ' both is reported as after hours.
                            If us_zn1_id(CInt(rs_abonado.Fields("usr").Value.ToString), CType(zona, String)) = True Then
                                'Inserto aquí el procedimiento:
                                If fuera_apert(CType(evt, String), CType(numparticion, String)) = True Then
                                    rs_temp_estado = New ADODB.Recordset
                                    ' The same lookup by receiver number chooses the destination
                                    ' in every branch. No row in deshabilita_est means the event
                                    ' is stored as pending; an existing row sends it directly to
                                    ' history with an automatic-dispatch note.
                                    abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                                    If rs_temp_estado.EOF = True Then
                                        ' Any value of idioma other than "English" gives the
                                        ' Spanish texts for the description and the dispatch note.
                                        If idioma = "English" Then
                                            ' Pending record fields, in order: evt, cuenta,
                                            ' sector, description, level "2", code with numreten
                                            ' appended, user name with zone appended, partition,
                                            ' receiver, status "O", then tecreten, ireten and
                                            ' tiporeten. For code "401", numreten "5", a user
                                            ' named "USER1" and zone 3, the code field is "401 -
                                            ' (5)" and the name field is "USER1 - (3)".
                                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "OPENING AFTER HOURS", "2", CType(codigo & " - (" & numreten & ")", String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                                        Else
                                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "APERTURA FUERA DE HORARIO", "2", CType(codigo & " - (" & numreten & ")", String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                                        End If
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                                            'Notificaciones / SMS / Mails
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' History records use a different field order from
                                            ' pending ones: evt, partition, bare code (no
                                            ' numreten), description, level, name with zone,
                                            ' cuenta, sector, time, date, dispatch note, ireten
                                            ' and tiporeten. The round trip through UTC gives back
                                            ' local time. The ":" and "/" in the .NET format
                                            ' patterns are culture-dependent separators, so the
                                            ' stored text follows the current culture.
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "OPENING AFTER HOURS", "2", CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        Else
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "APERTURA FUERA DE HORARIO", "2", CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        End If
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                                    End If
                                    ' Closed after the pending-or-history step and before the
                                    ' notification is built, so this branch leaves no lookup
                                    ' recordset open.
                                    rs_temp_estado.Close()
                                    If idioma = "English" Then
                                        ' Notification array of 15 items: evt, cuenta, sector,
                                        ' description, level, bare code, name with zone,
                                        ' partition, zone, two empty strings, the three
                                        ' teclado_gestor slots and a trailing Nothing.
                                        ' verifica_group_sms_mail_notify receives it as its only
                                        ' argument.
                                        varios_sms_mail_notify = {evt, cuenta, sector, "OPENING AFTER HOURS", "2", codigo, CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}
                                    Else
                                        varios_sms_mail_notify = {evt, cuenta, sector, "APERTURA FUERA DE HORARIO", "2", codigo, CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}
                                    End If

                                    ' The thread goes into the shared field thread_sms_whats,
                                    ' which each opening overwrites. This method starts it and
                                    ' returns without waiting, so SMS and mail are sent while
                                    ' later events are being handled.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(varios_sms_mail_notify)
                                ElseIf pasada_apert(CType(evt, String), CType(numparticion, String)) = True Then
                                    ' Reached only when fuera_apert is false; the same
                                    ' pending-or-history and notification steps run with the
                                    ' past-hours description.
                                    rs_temp_estado = New ADODB.Recordset
                                    abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                                    If rs_temp_estado.EOF = True Then

                                        If idioma = "English" Then
                                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "OPENING HOURS LAST", CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                                        Else
                                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "APERTURA PASADA DE HORARIO", CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                                        End If
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                                            'Notificaciones / SMS / Mails
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "OPENING HOURS LAST", CType(descripcion_evento, String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        Else
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "APERTURA PASADA DE HORARIO", CType(descripcion_evento, String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        End If
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                                    End If
                                    rs_temp_estado.Close()
                                    If idioma = "English" Then
                                        varios_sms_mail_notify = {evt, cuenta, sector, "OPENING HOURS LAST", "2", codigo, CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                                    Else
                                        varios_sms_mail_notify = {evt, cuenta, sector, "APERTURA PASADA DE HORARIO", "2", codigo, CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                                    End If
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(varios_sms_mail_notify)
                                Else
                                    ' When neither schedule check applies, the event keeps its own
                                    ' description and level from positions 4 and 5 of the input
                                    ' array, and the same steps follow.
                                    rs_temp_estado = New ADODB.Recordset
                                    abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                                    If rs_temp_estado.EOF = True Then
                                        temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), CType(descrip, String), CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                                            'Notificaciones / SMS / Mails
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), CType(descrip, String), CType(descripcion_evento, String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        Else
                                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), CType(descrip, String), CType(descripcion_evento, String), CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                                        End If
                                        evento_registrado = True
                                        'Inserto aquí el procedimiento:
                                        varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                                    End If
                                    rs_temp_estado.Close()
                                    ' Unlike the two schedule branches above, which send level
                                    ' "2", this notification carries the event's own level
                                    ' descripcion_evento.
                                    varios_sms_mail_notify = {evt, cuenta, sector, descrip, descripcion_evento, codigo, CType(rs_abonado.Fields("nombre").Value.ToString & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(varios_sms_mail_notify)
                                End If
                                ' Jumps past the fallback block so that an event credited to a
                                ' user is recorded and notified only once.
                                GoTo cierre
                            End If
                            ' Reached only when this user failed the zone check; if the loop ends
                            ' with no match, control continues to the fallback block.
                            rs_abonado.MoveNext()
                        End While
                    End If
                End If

            Catch ex As Exception
                ' An error during the user search is logged, and unless the user's event was already
                ' recorded, control then continues into the fallback block, which builds its own
                ' records under the name from the input array.
                Err.Clear()
                If Not (rs_temp_estado Is Nothing) AndAlso rs_temp_estado.State > 0 Then rs_temp_estado.Close()
                ' The context text joins evt, cuenta, partition, code, sector and subscriber name
                ' so the failing event can be traced in the log.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 1" & evt & " - " & cuenta & " num_part: " & numparticion & " codigo: " & codigo & " particion:" & sector & " descrip: " & abonado)
                If evento_registrado Then GoTo cierre
            End Try

            ' Fallback, used when no user matched or the search was skipped. It makes the same
            ' schedule checks, with fuera_apert taking priority over pasada_apert, but the name
            ' field uses the subscriber name from position 6 of the input array instead of a user
            ' name. This fuera_apert call sits outside the inner handlers, so an error in it goes
            ' to the outer handler.
            If fuera_apert(CType(evt, String), CType(numparticion, String)) = True Then
                Try
                    rs_temp_estado = New ADODB.Recordset
                    abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                    If rs_temp_estado.EOF = True Then
                        If idioma = "English" Then
                            ' With subscriber name "SITE A" and zone 3, the name field becomes
                            ' "SITE A - (3)"; the code field again carries numreten, for example
                            ' "401 - (5)".
                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "OPENING AFTER HOURS", "2", CType(codigo & " - (" & numreten & ")", String), CType(abonado & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                        Else
                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "APERTURA FUERA DE HORARIO", "2", CType(codigo & " - (" & numreten & ")", String), CType(abonado & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                        End If
                        'Inserto aquí el procedimiento:
                        If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                            'Notificaciones / SMS / Mails
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "OPENING AFTER HOURS", "2", CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                        Else
                            hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "APERTURA FUERA DE HORARIO", "2", CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                        End If
                        'Inserto aquí el procedimiento:
                        varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                    End If
                    rs_temp_estado.Close()
                    If idioma = "English" Then
                        ' The notification fields have the same layout as in the user branches, so
                        ' verifica_group_sms_mail_notify gets the same layout whether or not a
                        ' user was found.
                        varios_sms_mail_notify = {evt, cuenta, sector, "OPENING AFTER HOURS", "2", codigo, CType(abonado & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                    Else
                        varios_sms_mail_notify = {evt, cuenta, sector, "APERTURA FUERA DE HORARIO", "2", codigo, CType(abonado & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                    End If

                    ' Each fallback branch has its own handler, so a failure here is logged under
                    ' its own tag and does not reach the outer handler that writes to
                    ' eventlog_control.
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(varios_sms_mail_notify)
                Catch ex As Exception
                    Err.Clear()
                    If Not (rs_temp_estado Is Nothing) AndAlso rs_temp_estado.State > 0 Then rs_temp_estado.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 2" & evt & " - " & cuenta & " num_part: " & numparticion & " codigo: " & codigo & " particion:" & sector & " descrip: " & abonado)
                End Try
            Else
                Try
                    ' pasada_apert is checked only when fuera_apert returned false; an error in
                    ' this check or in the steps below is logged under tag 3.
                    If pasada_apert(CType(evt, String), CType(numparticion, String)) = True Then
                        rs_temp_estado = New ADODB.Recordset
                        abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                        If rs_temp_estado.EOF = True Then

                            If idioma = "English" Then
                                temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "OPENING HOURS LAST", CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(abonado & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                            Else
                                temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), "APERTURA PASADA DE HORARIO", CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(abonado & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                            End If
                            'Inserto aquí el procedimiento:
                            If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                                'Notificaciones / SMS / Mails
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "OPENING HOURS LAST", CType(descripcion_evento, String), CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                            Else
                                hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), "APERTURA PASADA DE HORARIO", CType(descripcion_evento, String), CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                            End If
                            'Inserto aquí el procedimiento:
                            varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                        End If
                        rs_temp_estado.Close()
                        If idioma = "English" Then
                            ' In this fallback branch, the level sent with the past-hours
                            ' notification is descripcion_evento, not a fixed "2".
                            varios_sms_mail_notify = {evt, cuenta, sector, "OPENING HOURS LAST", descripcion_evento, codigo, CType(abonado & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                        Else
                            varios_sms_mail_notify = {evt, cuenta, sector, "APERTURA PASADA DE HORARIO", descripcion_evento, codigo, CType(abonado & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                        End If

                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(varios_sms_mail_notify)
                    Else
                        rs_temp_estado = New ADODB.Recordset
                        abre_consulta_m9(rs_temp_estado, "select * from deshabilita_est where numero = ?", numret)
                        If rs_temp_estado.EOF = True Then
                            ' Without a schedule condition, the fallback stores the event with its
                            ' own description and level under the subscriber name.
                            temp_dat_id_m9({CType(evt, String), CType(cuenta, String), CType(sector, String), CType(descrip, String), CType(descripcion_evento, String), CType(codigo & " - (" & numreten & ")", String), CType(abonado & " - (" & zona & ")", String), CType(numparticion, String), CType(numret, String), "O", CType(tecreten, String), CType(ireten, String), CType(tiporeten, String), "", Nothing})
                            'Inserto aquí el procedimiento:
                            If varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String)) = True Then
                                'Notificaciones / SMS / Mails
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), CType(descrip, String), CType(descripcion_evento, String), CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", CType(ireten, String), CType(tiporeten, String), Nothing})
                            Else
                                hist_dat_id({CType(evt, String), CType(numparticion, String), CType(codigo, String), CType(descrip, String), CType(descripcion_evento, String), CType(abonado & " - (" & zona & ")", String), CType(cuenta, String), CType(sector, String), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("HH:mm:ss"), System.DateTime.Now.ToUniversalTime.ToLocalTime.ToString("dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", CType(ireten, String), CType(tiporeten, String), Nothing})
                            End If
                            'Inserto aquí el procedimiento:
                            varios_apertura(CType(evt, String), CType(numparticion, String), CType(cuenta, String), CType(sector, String))
                        End If
                        rs_temp_estado.Close()
                        varios_sms_mail_notify = {evt, cuenta, sector, descrip, descripcion_evento, codigo, CType(abonado & " - (" & zona & ")", String), numparticion, zona, "", "", teclado_gestor(0), teclado_gestor(1), teclado_gestor(2), Nothing}

                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(varios_sms_mail_notify)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not (rs_temp_estado Is Nothing) AndAlso rs_temp_estado.State > 0 Then rs_temp_estado.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - aperturaCID 3" & evt & " - " & cuenta & " num_part: " & numparticion & " codigo: " & codigo & " particion:" & sector & " descrip: " & abonado)
                End Try
            End If
' Both the matched-user path (through GoTo) and the end of the fallback arrive here, so rs_abonado
' is closed here on both normal paths.
cierre:
            rs_abonado.Close()
        Catch ex As Exception
            ' Any error the inner handlers do not catch ends here, including one from the first
            ' query or from closing rs_abonado. The recordset is closed only if it is still open
            ' (State above 0), with its filter cleared first, and then the reference is released.
            Err.Clear()
            If Not (rs_abonado Is Nothing) Then
                If rs_abonado.State > 0 Then
                    rs_abonado.Filter = ""
                    rs_abonado.Close()
                End If
                rs_abonado = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - apertura_CID")
            ' Besides the error log entry, the event code is written through eventlog_control so
            ' the failure is recorded in a second place.
            eventlog_control.WriteEntry("Module2.9 - apertura_CID " & codigo)
        End Try
    End Sub

#End Region

End Module
