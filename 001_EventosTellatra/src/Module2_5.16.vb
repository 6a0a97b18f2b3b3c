Imports ADODB
Imports System.Data.OleDb
Imports System.IO.File
Imports System.Threading

Partial Module Module2_5

    Friend Sub cierre_NT(array_cierre_NT_m5 As Object())

        ' The fourteen positions of the array are read before the Try, so an array shorter than
        ' fourteen elements throws to the caller instead of being logged by the Catch at the end.
        Dim codigo_SIA_CI_NT_m5 As Object = array_cierre_NT_m5(0)
        Dim num_part As Object = array_cierre_NT_m5(1)
        Dim codigo As Object = array_cierre_NT_m5(2)
        Dim part As Object = array_cierre_NT_m5(3)
        Dim id_arma As Object = array_cierre_NT_m5(4)
        Dim buffer As Object = array_cierre_NT_m5(5)
        Dim descrip As Object = array_cierre_NT_m5(6)
        Dim zona As Object = array_cierre_NT_m5(7)
        Dim alertID As Object = array_cierre_NT_m5(8)
        Dim buffer2 As Object = array_cierre_NT_m5(9)
        Dim g2 As Object = array_cierre_NT_m5(10)
        Dim g4 As Object = array_cierre_NT_m5(11)
        Dim g1 As Object = array_cierre_NT_m5(12)
        Dim num_us_zn As Object = array_cierre_NT_m5(13)


        Dim Rs_cierre_NT As New Recordset
        ' Nothing in this method fills zn_ids, so positions 11 to 13 of both notification arrays
        ' always carry the three empty strings set here.
        Dim zn_ids As String() = {"", "", "", Nothing}

        Try

            ' Val returns 0 for empty or non-numeric text, so an unusable partition falls back to
            ' num_us_zn when that is positive; for example, part "" and num_us_zn 3 give part 3,
            ' which then appears in every label as " - (3)".
            If Val(part) = 0 And num_us_zn > 0 Then
                part = num_us_zn
            End If

            ' Doubling single quotes keeps a value such as O'Hara inside the SQL string literal;
            ' the read-only recordset lists the account's users for this partition number over the
            ' module's dbs connection.
            Rs_cierre_NT.Open("select * from usuarios where cuenta_mst = '" & Strings.Replace(codigo_SIA_CI_NT_m5 & "", "'", "''") & "' and num_part = '" & Strings.Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try

                ' The user search runs only when g1 is shorter than three characters (Len of
                ' Nothing is 0); otherwise control goes straight to the fallback block that labels
                ' the entry with descrip.
                If Len(g1) < 3 Then

                    ' verifica_evento must accept the code and id_arma pair, or no user is looked
                    ' up and the fallback block handles the closing.
                    If verifica_evento(codigo, id_arma) = True Then
                        Do While Rs_cierre_NT.EOF = False

                            ' The first row that us_zn1_id matches against part is used; later
                            ' rows are never examined because this branch leaves the loop through
                            ' GoTo.
                            If us_zn1_id(Rs_cierre_NT.Fields("usr").Value.ToString, part) Then

                                Try

                                    ' When pasada_cierre reports the closing as late, the fixed
                                    ' late-closing text replaces id_arma as the event text; the
                                    ' language only changes the wording, not the other arguments.
                                    If pasada_cierre(codigo_SIA_CI_NT_m5, num_part) = True Then
                                        If idioma = "English" Then
                                            ' Now.ToUniversalTime.ToLocalTime gives local time,
                                            ' written as 24-hour "HH:mm:ss" and day-first
                                            ' "dd/MM/yyyy", so 7:05 pm on 3 March becomes 19:05:00
                                            ' and 03/03/...
                                            hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, "CLOSING TIME PAST", buffer, Rs_cierre_NT.Fields("nombre").Value.ToString & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", g2, g4, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, "CIERRE PASADO DE HORARIO", buffer, Rs_cierre_NT.Fields("nombre").Value.ToString & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", g2, g4, Nothing)
                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, id_arma, buffer, Rs_cierre_NT.Fields("nombre").Value.ToString & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", g2, g4, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, id_arma, buffer, Rs_cierre_NT.Fields("nombre").Value.ToString & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", g2, g4, Nothing)
                                        End If

                                    End If
                                Catch ex As Exception
                                    ' A failed history write is only logged; varios_cierre and the
                                    ' notification below still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Pasada Cierre  - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
                                End Try

                                Try

                                    ' The closing tasks run after the history write, in their own
                                    ' Try so that a failure does not stop the notification.
                                    varios_cierre(codigo_SIA_CI_NT_m5, num_part, zona, alertID)

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Varios Cierre  - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
                                End Try

                                ' The label pairs the user's name with the partition, such as "Ana
                                ' - (2)"; positions 9 and 10 are empty strings and the last slot
                                ' is Nothing, the layout verifica_group_sms_mail_notify receives.
                                Dim array_group_notify_paso As String() = {codigo_SIA_CI_NT_m5, zona, alertID, id_arma, buffer, codigo, Rs_cierre_NT.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, part, "", "", zn_ids(0), zn_ids(1), zn_ids(2), Nothing}

                                ' thread_sms_whats is a shared field that each call overwrites;
                                ' the thread is started and never joined, so this method returns
                                ' without waiting for SMS or e-mail delivery.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)

                                thread_sms_whats.Start(array_group_notify_paso)

                                ' Jumping past the fallback block keeps one closing from producing
                                ' a second history entry and a second notification.
                                GoTo cerrar

                            End If

                            ' Only rows that do not match advance the cursor; reaching EOF without
                            ' a match leaves the loop and continues into the fallback block.
                            Rs_cierre_NT.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An error anywhere in the user search is logged and execution continues into the
                ' fallback block below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  CierreNT - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
            End Try

            Try

                ' The fallback repeats the late-or-normal choice but labels the entry with the
                ' event's descrip instead of a user's name.
                If pasada_cierre(codigo_SIA_CI_NT_m5, num_part) = True Then
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, "CLOSING TIME PAST", buffer, descrip & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", g2, g4, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, "CIERRE PASADO DE HORARIO", buffer, descrip & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", g2, g4, Nothing)
                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, id_arma, buffer, descrip & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", g2, g4, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m5, num_part, codigo, id_arma, buffer, descrip & " - (" & part & ")", zona, alertID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", g2, g4, Nothing)
                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
            End Try

            Try

                ' The same closing tasks as in the matched-user path, reached only when no user
                ' was matched.
                varios_cierre(codigo_SIA_CI_NT_m5, num_part, zona, alertID)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Varios Cierre 2 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
            End Try

            Dim array_group_notify_paso_2 As String() = {codigo_SIA_CI_NT_m5, zona, alertID, id_arma, buffer, codigo, descrip & " - (" & part & ")", num_part, part, "", "", zn_ids(0), zn_ids(1), zn_ids(2), Nothing}

            ' The notification carries the same layout as the user path, with descrip in the label
            ' position.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)

            thread_sms_whats.Start(array_group_notify_paso_2)

cerrar:
            ' Both paths meet here, so the recordset is closed once whether or not a user was
            ' found.
            Rs_cierre_NT.Close()

        Catch ex As Exception
            Err.Clear()

            ' On an unexpected error the recordset is closed only if its State shows it open, its
            ' Filter is cleared first, and the reference is released before logging.
            If Rs_cierre_NT Is Nothing = False Then
                If Rs_cierre_NT.State > 0 Then
                    Rs_cierre_NT.Filter = ""
                    Rs_cierre_NT.Close()
                End If
                Rs_cierre_NT = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.5 - codigo_SIA_CI_NT_m5 -  " & codigo_SIA_CI_NT_m5 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & alertID & " descrip: " & descrip)
        End Try

    End Sub

End Module
