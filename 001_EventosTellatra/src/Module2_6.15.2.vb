' Records a closing event for one account partition and starts its follow-up work. The account's
' users are read through the shared connection dbs, and the first user who passes us_zn1_id for
' the event type gives the name on the record. If no user qualifies, or the checks before the loop
' fail, descrip is used instead. The record goes to temp_dat_id_m6 when deshabilita_est has no row
' for numero, and otherwise straight to hist_dat_id; varios_cierre and a notification thread
' follow. Each step has its own Try block, so a failure is logged and the next step still runs.
Imports System.Threading
Imports ADODB

Partial Module Module2_6

#Region "Eventos CID"

    ''' <summary>
    ''' The array must hold at least 16 elements in this fixed order. The values are unpacked before
    ''' the outer Try, so a short or Nothing array throws straight back to the caller.
    ''' </summary>
    Private Sub cierre_CID(array_cierre_cid_m6 As Object())

        Dim cid As Object = array_cierre_cid_m6(0)
        Dim num_part As Object = array_cierre_cid_m6(1)
        Dim codigo As Object = array_cierre_cid_m6(2)
        Dim tipo_ev As Object = array_cierre_cid_m6(3)
        Dim usuario As Object = array_cierre_cid_m6(4)
        Dim linea1 As Object = array_cierre_cid_m6(5)
        Dim linea2 As Object = array_cierre_cid_m6(6)
        Dim descrip As Object = array_cierre_cid_m6(7)
        Dim particion As Object = array_cierre_cid_m6(8)
        Dim numero As Object = array_cierre_cid_m6(9)
        ' particion and partition are separate elements. partition only appears inside the code
        ' text sent to temp_dat_id_m6; for example, codigo "1401" with partition "2" gives "1401 -
        ' (2)".
        Dim partition As Object = array_cierre_cid_m6(10)
        Dim codigo_E As Object = array_cierre_cid_m6(11)
        Dim particion_E As Object = array_cierre_cid_m6(12)
        Dim origen As Object = array_cierre_cid_m6(13)
        Dim descrip_E As Object = array_cierre_cid_m6(14)
        ' part is read only as the fallback event type below.
        Dim part As Object = array_cierre_cid_m6(15)

        Dim rs_usuarios As New ADODB.Recordset
        Dim rs_cuentas As Recordset
        ' EV_CID has four slots, 0 to 3. Slots 0 to 2 are set blank and passed as notification
        ' fields 11 to 13; slot 3 is never read.
        Dim EV_CID(3) As String
        EV_CID(0) = ""
        EV_CID(1) = ""
        EV_CID(2) = ""

        Try

            ' Val returns 0 for an empty or non-numeric type as well as for "0", so any of these
            ' is replaced when part is positive. For example, tipo_ev "" with part 3 makes the
            ' labels below read "Name - (3)".
            If Val(tipo_ev) = 0 And part > 0 Then
                tipo_ev = part
            End If

            ' Single quotes are doubled so each value stays inside its SQL literal.
            rs_usuarios.Open("select * from usuarios where cuenta_mst = '" & Replace(cid, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' A descrip_E of three or more characters skips the per-user pass, and the event
                ' is recorded under descrip further down.
                If Len(descrip_E) < 3 Then

                    ' When verifica_evento returns False, no user is tried and the description
                    ' branch handles the event.
                    If verifica_evento(codigo, usuario) Then
                        Do Until rs_usuarios.EOF

                            ' Only the first user for whom us_zn1_id returns True is used; the
                            ' GoTo at the end of this branch leaves the loop.
                            If us_zn1_id(rs_usuarios.Fields("usr").Value.ToString, tipo_ev) Then

                                rs_cuentas = New Recordset

                                ' This lookup by numero picks the destination. With no row, the
                                ' event goes to temp_dat_id_m6; with a row, it goes straight to
                                ' hist_dat_id with an automatic dispatch note written in idioma's
                                ' language.
                                rs_cuentas.Open("select * from deshabilita_est where numero = '" & Replace(numero, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If rs_cuentas.EOF Then

                                    Try

                                        ' When pasada_cierre is True, the user column gets a fixed
                                        ' closing-time-past text in the selected language instead
                                        ' of usuario; the other fields stay the same.
                                        If (pasada_cierre(cid, num_part)) Then

                                            If idioma = "English" Then
                                                temp_dat_id_m6({cid, linea2, particion, "CLOSING TIME PAST", linea1, codigo & " - (" & partition & ")", rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                                            Else
                                                temp_dat_id_m6({cid, linea2, particion, "CIERRE PASADO DE HORARIO", linea1, codigo & " - (" & partition & ")", rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                                            End If

                                        Else
                                            temp_dat_id_m6({cid, linea2, particion, usuario, linea1, codigo & " - (" & partition & ")", rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                                        End If

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    ' varios_cierre still runs when the insert above failed,
                                    ' because that failure is caught and logged first.
                                    Try
                                        varios_cierre(cid, num_part, linea2, particion)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else

                                    Try

                                        If (pasada_cierre(cid, num_part)) Then

                                            If idioma = "English" Then
                                                ' Converting to universal time and back gives local
                                                ' time, which is written as HH:mm:ss and dd/MM/yyyy
                                                ' strings.
                                                hist_dat_id({cid, num_part, codigo, "CLOSING TIME PAST", linea1, rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", particion_E, origen, Nothing})
                                            Else
                                                hist_dat_id({cid, num_part, codigo, "CIERRE PASADO DE HORARIO", linea1, rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", particion_E, origen, Nothing})
                                            End If

                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id({cid, num_part, codigo, usuario, linea1, rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", particion_E, origen, Nothing})
                                            Else
                                                hist_dat_id({cid, num_part, codigo, usuario, linea1, rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", particion_E, origen, Nothing})
                                            End If

                                        End If

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try

                                        varios_cierre(cid, num_part, linea2, particion)

                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' rs_cuentas is closed before the notification is queued; a new
                                ' Recordset is created each time it is opened.
                                rs_cuentas.Close()

                                'Montamos Array para llamar al hilo de envío de la notificación por sms y email 
                                Dim array_sms(14) As String

                                ' Fields 0 to 8 of the payload mirror the recorded event with the
                                ' chosen user's name. Fields 9 and 10 are blank, 11 to 13 come
                                ' from EV_CID, and index 14 is left Nothing.
                                array_sms(0) = cid
                                array_sms(1) = linea2
                                array_sms(2) = particion
                                array_sms(3) = usuario
                                array_sms(4) = linea1
                                array_sms(5) = codigo
                                array_sms(6) = rs_usuarios.Fields("nombre").Value.ToString + " - (" & tipo_ev & ")"
                                array_sms(7) = num_part
                                array_sms(8) = tipo_ev
                                array_sms(9) = ""
                                array_sms(10) = ""
                                array_sms(11) = EV_CID(0)
                                array_sms(12) = EV_CID(1)
                                array_sms(13) = EV_CID(2)

                                ' thread_sms_whats is a shared field that is reassigned on every
                                ' call, so it only refers to the latest notification thread; this
                                ' method does not wait for it.
                                thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
                                thread_sms_whats.Start(array_sms)

                                ' Jumping to cierre_usuarios skips the description branch, so an
                                ' event handled for a matched user is not recorded a second time
                                ' under descrip.
                                GoTo cierre_usuarios

                            End If

                            ' This line is reached only for users who fail us_zn1_id. When all
                            ' users fail, the loop ends at EOF and control falls through to the
                            ' description branch.
                            rs_usuarios.MoveNext()
                        Loop

                    End If

                End If

            Catch ex As Exception
                ' The exception is logged and control carries on into the description branch, so
                ' the event can still be recorded under descrip.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - codigo_SIA_CI_m6 - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' The fallback path uses the same lookup and destination rule as above, but labels the
            ' user column with descrip and the event type, for example "Door - (3)".
            rs_cuentas = New Recordset

            rs_cuentas.Open("select * from deshabilita_est where numero = '" & Replace(numero, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_cuentas.EOF Then

                Try

                    If (pasada_cierre(cid, num_part)) Then

                        If idioma = "English" Then
                            temp_dat_id_m6({cid, linea2, particion, "CLOSING TIME PAST", linea1, codigo & " - (" & partition & ")", descrip & " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                        Else
                            temp_dat_id_m6({cid, linea2, particion, "CIERRE PASADO DE HORARIO", linea1, codigo & " - (" & partition & ")", descrip & " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                        End If

                    Else
                        ' When the closing time has not passed, usuario is passed unchanged as the
                        ' user column.
                        temp_dat_id_m6({cid, linea2, particion, usuario, linea1, codigo & " - (" & partition & ")", descrip & " - (" & tipo_ev & ")", num_part, numero, "C", codigo_E, particion_E, origen, "", Nothing})
                    End If

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

                Try
                    varios_cierre(cid, num_part, linea2, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

            Else

                ' This is the same history insert as in the per-user branch, with descrip in place
                ' of the user's name.
                Try
                    If (pasada_cierre(cid, num_part)) Then
                        If idioma = "English" Then
                            hist_dat_id({cid, num_part, codigo, "CLOSING TIME PAST", linea1, descrip & " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", particion_E, origen, Nothing})
                        Else
                            hist_dat_id({cid, num_part, codigo, "CIERRE PASADO DE HORARIO", linea1, descrip & " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", particion_E, origen, Nothing})
                        End If

                    Else
                        If idioma = "English" Then
                            hist_dat_id({cid, num_part, codigo, usuario, linea1, descrip & " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", particion_E, origen, Nothing})
                        Else
                            hist_dat_id({cid, num_part, codigo, usuario, linea1, descrip & " - (" & tipo_ev & ")", linea2, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", particion_E, origen, Nothing})
                        End If

                    End If

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Cierre_CID - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

                Try
                    varios_cierre(cid, num_part, linea2, particion)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Varios Cierre - Cierre_CID - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

            End If

            ' This point is reached whenever the per-user branch did not take the GoTo, including
            ' after a caught exception in that branch.
            rs_cuentas.Close()

            'Montamos Array para llamar al hilo de envío de la notificación por sms y email 
            Dim array_sms_2(14) As String

            array_sms_2(0) = cid
            array_sms_2(1) = linea2
            array_sms_2(2) = particion
            array_sms_2(3) = usuario
            array_sms_2(4) = linea1
            array_sms_2(5) = codigo
            ' Only field 6 differs from the per-user payload: it carries descrip instead of the
            ' user's name.
            array_sms_2(6) = descrip & " - (" & tipo_ev & ")"
            array_sms_2(7) = num_part
            array_sms_2(8) = tipo_ev
            array_sms_2(9) = ""
            array_sms_2(10) = ""
            array_sms_2(11) = EV_CID(0)
            array_sms_2(12) = EV_CID(1)
            array_sms_2(13) = EV_CID(2)

            thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
            thread_sms_whats.Start(array_sms_2)

' Both paths meet here, and this is the only place rs_usuarios is closed on a normal exit.
cierre_usuarios:
            rs_usuarios.Close()

        Catch ex As Exception
            Err.Clear()

            ' A State above zero means the recordset is still open. Its Filter is cleared before
            ' it is closed, and the variable is released in both cases.
            If Not rs_usuarios Is Nothing Then
                If rs_usuarios.State > 0 Then
                    rs_usuarios.Filter = ""
                    rs_usuarios.Close()
                End If
                rs_usuarios = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.6 -  Cierre_CID - " & cid & " - " & linea2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

            ' Only this outer failure also writes the event code to eventlog_control, in addition
            ' to the error log.
            eventlog_control.WriteEntry("Module2.6 - Cierre_CID " & codigo)

        End Try

    End Sub

#End Region

End Module
