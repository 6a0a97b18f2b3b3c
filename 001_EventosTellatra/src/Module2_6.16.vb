Imports System.Threading
Imports ADODB


Partial Module Module2_6

    ''' <summary>
    ''' Unpacks a fourteen-element object array (indices 0 to 13) into late-bound locals. It then
    ''' writes one history row, runs varios_cierre and starts one notification thread. When a user
    ''' matches, that work is done with the user's name and control jumps to cierre_fin. Otherwise
    ''' the fallback path below does it with descrip. Each step has its own Try, so a failure in one
    ''' step still lets the next one run.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m6 As Object())


        ' Index 0 is the account code: it is matched against cuenta_mst and passed first to every
        ' helper.
        Dim codigo_SIA_CI_NT_m6 As Object = array_cierre_NT_m6(0)
        Dim num_part As Object = array_cierre_NT_m6(1)
        Dim codigo As Object = array_cierre_NT_m6(2)
        Dim detalle As Object = array_cierre_NT_m6(3)
        Dim zona As Object = array_cierre_NT_m6(4)
        Dim ref As Object = array_cierre_NT_m6(5)
        Dim descrip As Object = array_cierre_NT_m6(6)
        Dim descrip_pto As Object = array_cierre_NT_m6(7)
        Dim particion As Object = array_cierre_NT_m6(8)
        Dim codigo_sia As Object = array_cierre_NT_m6(9)
        Dim num_serie As Object = array_cierre_NT_m6(10)
        Dim usr As Object = array_cierre_NT_m6(11)
        ' Only a t_ev shorter than three characters enters the per-user lookup.
        Dim t_ev As Object = array_cierre_NT_m6(12)
        Dim ult_tkn As Object = array_cierre_NT_m6(13)


        Dim conn24 As New Recordset

        ' Supplies empty strings for slots 11 to 13 of both notification arrays; this method never
        ' changes them afterwards.
        Dim array_sms_mail_one(3) As String : array_sms_mail_one(0) = "" : array_sms_mail_one(1) = "" : array_sms_mail_one(2) = ""

        Try

            ' Val reads only a leading number, so "", "0" or non-numeric text all count as 0. For
            ' example, detalle "" with ult_tkn 7 becomes 7, which is then used for user matching
            ' and shown as "(7)".
            If Val(detalle) = 0 And ult_tkn > 0 Then detalle = ult_tkn
            ' Single quotes are doubled so each value stays inside its quoted SQL literal. The
            ' read-only recordset lists every user of this account and partition for the loop
            ' below.
            conn24.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_CI_NT_m6 & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' Event types or codes that fail these checks skip the user search and go straight
                ' to the generic history write.
                If Len(t_ev) < 3 Then
                    If verifica_evento(codigo, zona) Then
                        ' Stops at the first user that us_zn1_id matches with detalle, so at most
                        ' one user-named record comes from this loop.
                        Do While Not conn24.EOF
                            If us_zn1_id(conn24.Fields("usr").Value.ToString(), detalle) Then

                                Try
                                    ' When pasada_cierre is True, the zone argument is replaced by
                                    ' a fixed late-closing label, so the record reads as a closing
                                    ' after schedule.
                                    If pasada_cierre(codigo_SIA_CI_NT_m6, num_part) Then
                                        If idioma = "English" Then
                                            ' Time and date come from the local clock as HH:mm:ss
                                            ' and dd/MM/yyyy strings. The last text marks the
                                            ' event as auto-dispatched with no procedure selected.
                                            hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, "CLOSING TIME PAST", ref, conn24.Fields("nombre").Value.ToString() & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_serie, usr, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, "CIERRE PASADO DE HORARIO", ref, conn24.Fields("nombre").Value.ToString() & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_serie, usr, Nothing)
                                        End If

                                    Else
                                        ' idioma only picks the language of the fixed texts; any
                                        ' value other than "English" gets Spanish.
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, zona, ref, conn24.Fields("nombre").Value.ToString() & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_serie, usr, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, zona, ref, conn24.Fields("nombre").Value.ToString() & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_serie, usr, Nothing)
                                        End If

                                    End If
                                Catch ex As Exception
                                    ' The log carries account, point, partition, code and
                                    ' description; execution then continues to varios_cierre.
                                    Err.Clear()
                                    errors_log(ex.Message, ("Servicio Eventos - Module2.6 -  Pasada Cierre  - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
                                End Try


                                Try
                                    ' Closing follow-up tasks are attempted even if the history
                                    ' write above failed.
                                    varios_cierre(codigo_SIA_CI_NT_m6, num_part, descrip_pto, particion)

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, ("Servicio Eventos - Module2.6 -  Varios Cierre  - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
                                End Try


                                ' Slot 6 holds the user's name plus the detail, e.g. "<nombre> -
                                ' (7)". Slots 9 and 10 are empty, and slot 14 is left unset.
                                Dim array_sms_mail_us(14) As String : array_sms_mail_us(0) = codigo_SIA_CI_NT_m6 : array_sms_mail_us(1) = descrip_pto : array_sms_mail_us(2) = particion : array_sms_mail_us(3) = zona : array_sms_mail_us(4) = ref : array_sms_mail_us(5) = codigo : array_sms_mail_us(6) = conn24.Fields("nombre").Value.ToString() & " - (" & detalle & ")" : array_sms_mail_us(7) = num_part : array_sms_mail_us(8) = detalle : array_sms_mail_us(9) = "" : array_sms_mail_us(10) = "" : array_sms_mail_us(11) = array_sms_mail_one(0) : array_sms_mail_us(12) = array_sms_mail_one(1) : array_sms_mail_us(13) = array_sms_mail_one(2)
                                ' Notification runs on its own thread so SMS or mail delivery does
                                ' not hold up event handling; the array travels as the thread's
                                ' state object.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_sms_mail_us)


                                ' Skips the fallback path so a matched user does not also get a
                                ' generic record, a second varios_cierre call or a second
                                ' notification.
                                GoTo cierre_fin

                            End If
                            ' If EOF is reached without a match, control falls through to the
                            ' fallback path.
                            conn24.MoveNext()
                        Loop

                    End If
                End If

            Catch ex As Exception
                ' A failure in the lookup is logged rather than rethrown, so the fallback path
                ' below still records the event.
                Err.Clear()
                errors_log(ex.Message, ("Servicio Eventos - Module2.6 -  CierreNT - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
            End Try


            ' Reached when no user matched, the event did not qualify, or the lookup failed. Here
            ' descrip takes the place of the user's name.
            Try

                ' Runs the same late-closing check as the user branch, evaluated again.
                If pasada_cierre(codigo_SIA_CI_NT_m6, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, "CLOSING TIME PAST", ref, descrip & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_serie, usr, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, "CIERRE PASADO DE HORARIO", ref, descrip & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_serie, usr, Nothing)
                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, zona, ref, descrip & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_serie, usr, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m6, num_part, codigo, zona, ref, descrip & " - (" & detalle & ")", descrip_pto, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_serie, usr, Nothing)
                    End If

                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, ("Servicio Eventos - Module2.6 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
            End Try


            Try
                ' Reached whenever the user branch did not jump to cierre_fin.
                varios_cierre(codigo_SIA_CI_NT_m6, num_part, descrip_pto, particion)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, ("Servicio Eventos - Module2.6 -  Varios Cierre 2 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
            End Try


            ' Same slot layout as the user array, but with descrip in slot 6; for example, descrip
            ' "Panel" and detalle 7 give "Panel - (7)".
            Dim array_sms_mail(14) As String : array_sms_mail(0) = codigo_SIA_CI_NT_m6 : array_sms_mail(1) = descrip_pto : array_sms_mail(2) = particion : array_sms_mail(3) = zona : array_sms_mail(4) = ref : array_sms_mail(5) = codigo : array_sms_mail(6) = descrip & " - (" & detalle & ")" : array_sms_mail(7) = num_part : array_sms_mail(8) = detalle : array_sms_mail(9) = "" : array_sms_mail(10) = "" : array_sms_mail(11) = array_sms_mail_one(0) : array_sms_mail(12) = array_sms_mail_one(1) : array_sms_mail(13) = array_sms_mail_one(2)
            ' thread_sms_whats lives outside this method and is overwritten on every call.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_sms_mail)

' Both paths meet here to close the recordset.
cierre_fin:
            conn24.Close()

        Catch ex As Exception
            Err.Clear()

            ' An outer failure may occur before the recordset opens. A State above 0 means it is
            ' open, so only then is it closed before the reference is dropped.
            If Not conn24 Is Nothing Then
                If conn24.State > 0 Then
                    conn24.Filter = ""
                    conn24.Close()
                End If
                conn24 = Nothing
            End If
            ' The error is logged and not rethrown, so callers do not receive it.
            errors_log(ex.Message, ("Servicio Eventos - Module2.6 - codigo_SIA_CI_NT_m6 -  " & codigo_SIA_CI_NT_m6 & " - " & descrip_pto & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip))
        End Try
    End Sub

End Module
