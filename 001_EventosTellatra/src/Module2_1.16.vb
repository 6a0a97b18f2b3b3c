Partial Module Module2_1

    ''' <summary>
    ''' Handles one closing event whose fields arrive positionally in a 14-element Object array. It
    ''' writes one history entry, runs the closing tasks and starts one notification thread. When
    ''' contenido is shorter than 3 characters, verifica_evento passes and a user row matches, the
    ''' entry carries that user's name. In every other case it carries descrip. Failures in each
    ''' step are logged and do not stop the later steps.
    ''' </summary>
    Friend Sub cierre_NT(array_cierre_NT_m1 As Object())
        ' Indices 0 to 13 are read by position, so callers must keep this exact order; a shorter
        ' array throws before the Try and escapes this method.
        Dim cuenta_mst As Object = array_cierre_NT_m1(0)
        Dim num_part As Object = array_cierre_NT_m1(1)
        Dim ut_cmd As Object = array_cierre_NT_m1(2)
        Dim cod_evento As Object = array_cierre_NT_m1(3)
        Dim registro As Object = array_cierre_NT_m1(4)
        Dim codigo_SIA_CI_NT_m1 As Object = array_cierre_NT_m1(5)
        Dim descrip As Object = array_cierre_NT_m1(6)
        Dim ptc_cpnd As Object = array_cierre_NT_m1(7)
        Dim Particion As Object = array_cierre_NT_m1(8)
        Dim rs_m1 As Object = array_cierre_NT_m1(9)
        Dim tipo_msj As Object = array_cierre_NT_m1(10)
        Dim prioridad As Object = array_cierre_NT_m1(11)
        Dim contenido As Object = array_cierre_NT_m1(12)
        Dim usuarios_cic As Object = array_cierre_NT_m1(13)
        Dim RecordsetPtrc As New ADODB.Recordset


        ' Only indices 0 to 2 are set and used; they stay empty and are forwarded as slots 11 to
        ' 13 of the notification array.
        Dim Array_sms_whats(3) As String
        Array_sms_whats(0) = ""
        Array_sms_whats(1) = ""
        Array_sms_whats(2) = ""

        Try


            ' Val returns 0 for empty or non-numeric text, so a code of "" with usuarios_cic = 5
            ' becomes 5 and is then used for user matching and in every description.
            If (Val(cod_evento) = 0) And (usuarios_cic > 0) Then
                cod_evento = usuarios_cic
            End If
            ' Single quotes are doubled so the values cannot break the SQL literal, and "& """
            ' turns Nothing into an empty string.
            RecordsetPtrc.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try

                ' Len of Nothing is 0, so a missing contenido also takes the user-lookup path;
                ' three or more characters skip straight to the generic entry below.
                If Len(contenido) < 3 Then
                    If verifica_evento(ut_cmd, registro) Then


                        ' Rows are scanned in recordset order and only the first row that
                        ' us_zn1_id accepts is used.
                        Do While (Not RecordsetPtrc.EOF)
                            If (us_zn1_id(RecordsetPtrc.Fields("usr").Value.ToString, cod_evento)) Then
                                Try
                                    ' When pasada_cierre is true, the fixed late-closing text
                                    ' replaces registro as the event text; otherwise registro is
                                    ' stored as received.
                                    If pasada_cierre(cuenta_mst, num_part) Then
                                        ' Any idioma other than exactly "English" produces the
                                        ' Spanish texts.
                                        If idioma = "English" Then
                                            ' Slot 5 is the user's nombre plus the code, e.g. code
                                            ' 5 gives "<nombre> - (5)".
                                            ' Now.ToUniversalTime.ToLocalTime yields local time,
                                            ' written as HH:mm:ss and dd/MM/yyyy.
                                            hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, "CLOSING TIME PAST", codigo_SIA_CI_NT_m1, RecordsetPtrc.Fields("nombre").Value.ToString & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tipo_msj, prioridad, Nothing})

                                        Else
                                            hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, "CIERRE PASADO DE HORARIO", codigo_SIA_CI_NT_m1, RecordsetPtrc.Fields("nombre").Value.ToString & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tipo_msj, prioridad, Nothing})

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, registro, codigo_SIA_CI_NT_m1, RecordsetPtrc.Fields("nombre").Value.ToString & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tipo_msj, prioridad, Nothing})

                                        Else
                                            hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, registro, codigo_SIA_CI_NT_m1, RecordsetPtrc.Fields("nombre").Value.ToString & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tipo_msj, prioridad, Nothing})

                                        End If


                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Pasada Cierre  - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
                                End Try
                                ' This has its own Try, so a failed history write does not prevent
                                ' the closing tasks or the notification.
                                Try

                                    varios_cierre(cuenta_mst, num_part, ptc_cpnd, Particion)

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Varios Cierre  - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
                                End Try

                                ' Declared with upper bound 14, so the array has 15 slots. Slots 9
                                ' and 10 are empty and slot 14 is left Nothing.
                                Dim array_whats_msm(14) As String
                                array_whats_msm(0) = cuenta_mst
                                array_whats_msm(1) = ptc_cpnd
                                array_whats_msm(2) = Particion
                                array_whats_msm(3) = registro
                                array_whats_msm(4) = codigo_SIA_CI_NT_m1
                                array_whats_msm(5) = ut_cmd
                                array_whats_msm(6) = RecordsetPtrc.Fields("nombre").Value.ToString & " - (" & cod_evento & ")"
                                array_whats_msm(7) = num_part
                                array_whats_msm(8) = cod_evento
                                array_whats_msm(9) = ""
                                array_whats_msm(10) = ""
                                array_whats_msm(11) = Array_sms_whats(0)
                                array_whats_msm(12) = Array_sms_whats(1)
                                array_whats_msm(13) = Array_sms_whats(2)
                                ' thread_sms_whats is shared, so each call overwrites the previous
                                ' reference. The thread is not joined, and notification sending
                                ' continues after this method returns.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_whats_msm)

                                ' Jumping to fin_cierre skips the generic entry below, so a
                                ' matched user produces exactly one history record and one
                                ' notification.
                                GoTo fin_cierre
                            End If
                            RecordsetPtrc.MoveNext()
                        Loop

                    End If


                End If
            Catch ex As Exception
                ' An exception anywhere in the lookup block is logged and execution falls through
                ' to the generic entry, even if part of the matched-user work already ran.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  CierreNT - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
            End Try
            ' Reached when contenido is long, verifica_evento fails, no row matches, or the lookup
            ' block threw. Slot 5 then holds descrip plus the code instead of a user name.
            Try
                ' pasada_cierre is evaluated again here, with the same late-closing substitution
                ' as in the user branch.
                If pasada_cierre(cuenta_mst, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, "CLOSING TIME PAST", codigo_SIA_CI_NT_m1, descrip & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tipo_msj, prioridad, Nothing})

                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, "CIERRE PASADO DE HORARIO", codigo_SIA_CI_NT_m1, descrip & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tipo_msj, prioridad, Nothing})

                    End If

                Else

                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, registro, codigo_SIA_CI_NT_m1, descrip & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", tipo_msj, prioridad, Nothing})

                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, ut_cmd, registro, codigo_SIA_CI_NT_m1, descrip & " - (" & cod_evento & ")", ptc_cpnd, Particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", tipo_msj, prioridad, Nothing})

                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Pasada Cierre 2 - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
            End Try
            ' The closing tasks run after the history write, under their own Try, for the same
            ' isolation as in the user branch.
            Try

                varios_cierre(cuenta_mst, num_part, ptc_cpnd, Particion)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Varios Cierre 2 - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
            End Try
            ' The layout is identical to array_whats_msm, so the notification thread reads both
            ' paths the same way.
            Dim array_whats_msm1(14) As String
            array_whats_msm1(0) = cuenta_mst
            array_whats_msm1(1) = ptc_cpnd
            array_whats_msm1(2) = Particion
            array_whats_msm1(3) = registro
            array_whats_msm1(4) = codigo_SIA_CI_NT_m1
            array_whats_msm1(5) = ut_cmd
            array_whats_msm1(6) = descrip & " - (" & cod_evento & ")"
            array_whats_msm1(7) = num_part
            array_whats_msm1(8) = cod_evento
            array_whats_msm1(9) = ""
            array_whats_msm1(10) = ""
            array_whats_msm1(11) = Array_sms_whats(0)
            array_whats_msm1(12) = Array_sms_whats(1)
            array_whats_msm1(13) = Array_sms_whats(2)
            ' This replaces the shared thread reference just as the user branch does.
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_whats_msm1)

' Both the matched-user jump and the fall-through path end here, so the recordset is closed once
' on every non-exception route.
fin_cierre:
            RecordsetPtrc.Close()

        Catch ex As Exception

            Err.Clear()
            ' State greater than 0 means the recordset is still open, so Close is only attempted
            ' on an open recordset. Setting it to Nothing releases the reference.
            If (RecordsetPtrc IsNot Nothing) Then
                If (RecordsetPtrc.State > 0) Then
                    RecordsetPtrc.Filter = ""
                    RecordsetPtrc.Close()
                End If
                RecordsetPtrc = Nothing
            End If

            ' The log text repeats the account, partition and event fields so a failed closing can
            ' be traced to its event.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - " & "codigo_SIA_CI_NT_m1 -  " & cuenta_mst & " - " & ptc_cpnd & " num_part: " & num_part & " codigo: " & ut_cmd & " particion:" & Particion & " descrip: " & descrip)
        End Try


    End Sub

End Module
