' Processes one closing event, passed in as a positional Object array, by writing a history
' record, running varios_cierre and starting a background notification thread. It first reads the
' usuarios rows for the account and partition. When the dispatch value is short and
' verifica_evento accepts the codes, it walks those rows until us_zn1_id matches the event's user,
' labels the history with that row's name, and jumps straight to cleanup. With no match, or when
' that path is skipped or throws, an account-level path repeats the same three steps and uses the
' account value as the name. pasada_cierre chooses between a fixed late-closing text and the alarm
' code, idioma selects English or Spanish wording, and the single recordset is closed either at
' salir or in the outer Catch.
Imports System.Threading

Partial Public Class modulo_eventos
    ''' <summary>
    ''' Expects at least 14 elements. The unpacking below sits outside every Try, so a shorter array
    ''' throws IndexOutOfRangeException straight to the caller, and nothing is logged.
    ''' </summary>
    Private Sub cierre_NT(array_cierre_NT_m2 As Object())

        Dim codigo_SIA_CI_NT_m2 As Object = array_cierre_NT_m2(0)
        Dim num_part_CI_NT_m2 As Object = array_cierre_NT_m2(1)
        Dim nom_cod_SIA_CI_NT_m2 As Object = array_cierre_NT_m2(2)
        Dim usr_id_CI_NT_m2 As Object = array_cierre_NT_m2(3)
        Dim cod_alarm_CI_NT_m2 As Object = array_cierre_NT_m2(4)
        Dim descrip_SIA_CI_NT_m2 As Object = array_cierre_NT_m2(5)
        ' cuenta_mst_CI_NT_m2 is not used in the query. It serves as the display name on the
        ' account-level path and appears in every log message.
        Dim cuenta_mst_CI_NT_m2 As Object = array_cierre_NT_m2(6)
        Dim linea_CI_NT_m2 As Object = array_cierre_NT_m2(7)
        Dim part_type_CI_NT_m2 As Object = array_cierre_NT_m2(8)
        Dim partition_CI_NT_SIA_m2 As Object = array_cierre_NT_m2(9)
        Dim msj_whats_user1_CI_NT_m2 As Object = array_cierre_NT_m2(10)
        Dim priority_CI_NT_m2 As Object = array_cierre_NT_m2(11)
        Dim dispatch_CI_NT_m2 As Object = array_cierre_NT_m2(12)
        ' Compared numerically below, so this element must be a number or convert to one.
        Dim priority_numeric_CI_NT_m2 As Object = array_cierre_NT_m2(13)

        Dim rs As New ADODB.Recordset

        ' Four slots. Slots 0 to 2 are set to empty strings and are never written again, so slots
        ' 11 to 13 of both notification arrays are always empty; slot 3 is never read.
        Dim array_whats_mail_sms_mns(3) As String
        array_whats_mail_sms_mns(0) = ""
        array_whats_mail_sms_mns(1) = ""
        array_whats_mail_sms_mns(2) = ""
        'FIN - VARIABLES GLOBALES DE LA FUNCTION

        Try
            ' A user id of zero falls back to the numeric priority. Val gives 0 for "" or "0", so
            ' an id of "" with priority 4 becomes 4. That value then feeds us_zn1_id, the name
            ' suffix and notification slot 8. And does not short-circuit, so the priority
            ' comparison runs even when the id is non-zero.
            If Val(usr_id_CI_NT_m2) = 0 And priority_numeric_CI_NT_m2 > 0 Then
                usr_id_CI_NT_m2 = priority_numeric_CI_NT_m2
            End If

            rs = New ADODB.Recordset
            ' Single quotes are doubled because the values sit inside quoted SQL literals, and
            ' appending "" turns Nothing into an empty string. If Open fails, the outer Catch
            ' runs and no history, follow-up or alert is produced at all.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_CI_NT_m2 & "", "'", "''") & "' and num_part = '" & Replace(num_part_CI_NT_m2 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Only a dispatch value shorter than three characters, such as an empty one, takes
                ' the per-user search. A longer value goes straight to the account-level path.
                If Len(dispatch_CI_NT_m2) < 3 Then
                    ' If verifica_evento returns anything but True, the per-user search is skipped
                    ' as well.
                    If verifica_evento(nom_cod_SIA_CI_NT_m2, cod_alarm_CI_NT_m2) = True Then
                        ' Rows are scanned in recordset order. The loop ends at the first row
                        ' us_zn1_id accepts, via GoTo salir, or at EOF. An empty result never
                        ' enters the loop.
                        Do While rs.EOF = False

                            ' us_zn1_id receives the row's usr column as text together with the
                            ' user id, which may have been replaced by the priority above.
                            If us_zn1_id(rs.Fields("usr").Value.ToString, usr_id_CI_NT_m2) = True Then
                                ' Failures in pasada_cierre or hist_dat_id are logged and
                                ' swallowed here, so varios_cierre and the notification for this
                                ' user still run.
                                Try
                                    ' When pasada_cierre returns True, slot 3 gets the fixed
                                    ' late-closing description; otherwise it gets the raw alarm
                                    ' code. The account-level path calls pasada_cierre again, so
                                    ' it runs once for each path taken.
                                    If pasada_cierre(codigo_SIA_CI_NT_m2, num_part_CI_NT_m2) = True Then
                                        ' Any idioma value other than "English" produces the
                                        ' Spanish texts.
                                        If idioma = "English" Then
                                            ' Upper bound 13 gives 14 slots. Slots 0 to 12 are
                                            ' filled, and slot 13 is still Nothing when the array
                                            ' reaches hist_dat_id.
                                            Dim array_hist(13) As String
                                            array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                                            array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                                            array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                                            array_hist(3) = "CLOSING TIME PAST" 'DESCRIPCION CODIGO SA
                                            array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                                            ' The name comes from the matched usuarios row. A NULL
                                            ' nombre arrives as DBNull, whose ToString is empty.
                                            ' So name "ABC" with id 7 gives "ABC - (7)", and a
                                            ' NULL name gives " - (7)".
                                            array_hist(5) = rs.Fields("nombre").Value.ToString & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                                            array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                                            array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                                            ' Converting Now to UTC and back returns local time
                                            ' again. The hour and the date come from two separate
                                            ' readings of Now.
                                            array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                                            array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                                            array_hist(10) = "Automatic Dispatch System - No Procedure Selected Event" 'DESCRIPCION DEL EVENTO
                                            array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                                            array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                                            hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                                        Else
                                            Dim array_hist(13) As String
                                            array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                                            array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                                            array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                                            array_hist(3) = "CIERRE PASADO DE HORARIO" 'DESCRIPCION CODIGO SA
                                            array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                                            array_hist(5) = rs.Fields("nombre").Value.ToString & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                                            array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                                            array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                                            array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                                            array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                                            array_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado" 'DESCRIPCION DEL EVENTO
                                            array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                                            array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                                            hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                                        End If
                                    Else
                                        ' Same record as the branch above, except that slot 3
                                        ' holds cod_alarm_CI_NT_m2 instead of the late-closing
                                        ' text.
                                        If idioma = "English" Then
                                            Dim array_hist(13) As String
                                            array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                                            array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                                            array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                                            array_hist(3) = cod_alarm_CI_NT_m2 'DESCRIPCION CODIGO SA
                                            array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                                            array_hist(5) = rs.Fields("nombre").Value.ToString & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                                            array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                                            array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                                            array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                                            array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                                            array_hist(10) = "Automatic Dispatch System - No Procedure Selected Event" 'DESCRIPCION DEL EVENTO
                                            array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                                            array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                                            hist_dat_id(array_hist) 'GUARDA EN HISTORICO
                                        Else
                                            Dim array_hist(13) As String
                                            array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                                            array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                                            array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                                            array_hist(3) = cod_alarm_CI_NT_m2 'DESCRIPCION CODIGO SA
                                            array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                                            array_hist(5) = rs.Fields("nombre").Value.ToString & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                                            array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                                            array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                                            array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                                            array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                                            array_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado" 'DESCRIPCION DEL EVENTO
                                            array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                                            array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                                            hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                                        End If

                                    End If
                                Catch ex As Exception
                                    ' Clears the Err object that Catch also fills. The log context
                                    ' that follows records the event's key fields so the failing
                                    ' event can be identified.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre  - codigo_SIA_CI_NT_m2 -  " &
                                               codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                                               " num_part: " & num_part_CI_NT_m2 &
                                               " codigo: " & nom_cod_SIA_CI_NT_m2 &
                                               " particion:" & part_type_CI_NT_m2 &
                                               " descrip: " & cuenta_mst_CI_NT_m2)
                                End Try

                                Try
                                    ' Runs once for the matched user whatever pasada_cierre
                                    ' returned. It has its own Try so that a failure does not stop
                                    ' the notification.
                                    varios_cierre(codigo_SIA_CI_NT_m2, num_part_CI_NT_m2, linea_CI_NT_m2, part_type_CI_NT_m2)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre  - codigo_SIA_CI_NT_m2 -  " &
                                               codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                                               " num_part: " & num_part_CI_NT_m2 &
                                               " codigo: " & nom_cod_SIA_CI_NT_m2 &
                                               " particion:" & part_type_CI_NT_m2 &
                                               " descrip: " & cuenta_mst_CI_NT_m2)
                                End Try

                                ' Upper bound 14 gives 15 slots, and slot 14 stays Nothing. Slots
                                ' 9 to 13 are always empty strings here. Slot 8 is the bare user
                                ' id, while slot 6 is the display form.
                                Dim array_whats_mail_sms_mns_1(14) As String
                                array_whats_mail_sms_mns_1(0) = codigo_SIA_CI_NT_m2
                                array_whats_mail_sms_mns_1(1) = linea_CI_NT_m2
                                array_whats_mail_sms_mns_1(2) = part_type_CI_NT_m2
                                array_whats_mail_sms_mns_1(3) = cod_alarm_CI_NT_m2
                                array_whats_mail_sms_mns_1(4) = descrip_SIA_CI_NT_m2
                                array_whats_mail_sms_mns_1(5) = nom_cod_SIA_CI_NT_m2
                                ' If this read throws, the per-user block's Catch logs the error.
                                ' Control then continues into the account-level path, even though
                                ' history and varios_cierre have already run for this user.
                                array_whats_mail_sms_mns_1(6) = rs.Fields("nombre").Value.ToString & " - (" & usr_id_CI_NT_m2 & ")"
                                array_whats_mail_sms_mns_1(7) = num_part_CI_NT_m2
                                array_whats_mail_sms_mns_1(8) = usr_id_CI_NT_m2
                                array_whats_mail_sms_mns_1(9) = ""
                                array_whats_mail_sms_mns_1(10) = ""
                                array_whats_mail_sms_mns_1(11) = array_whats_mail_sms_mns(0)
                                array_whats_mail_sms_mns_1(12) = array_whats_mail_sms_mns(1)
                                array_whats_mail_sms_mns_1(13) = array_whats_mail_sms_mns(2)

                                ' thread_sms_whats is a class-level field that each call
                                ' overwrites. The thread is not joined, so cierre_NT may return
                                ' while notifications are still being sent. Start with an argument
                                ' requires verifica_group_sms_mail_notify to take a single Object
                                ' parameter, which receives this freshly built array.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_whats_mail_sms_mns_1)

                                ' Skips the account-level path, so a matched user does not also
                                ' trigger the account-level history, varios_cierre and
                                ' notification.
                                GoTo salir
                            End If
                            ' Advances only past rows that us_zn1_id rejected.
                            rs.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Logging does not end the method. Execution proceeds to the account-level path
                ' below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  CierreNT - codigo_SIA_CI_NT_m2 -  " &
                           codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                           " num_part: " & num_part_CI_NT_m2 &
                           " codigo: " & nom_cod_SIA_CI_NT_m2 &
                           " particion:" & part_type_CI_NT_m2 &
                           " descrip: " & cuenta_mst_CI_NT_m2)
            End Try

            ' The account-level path is reached when the per-user search is skipped, finds no
            ' accepted row, or throws. It mirrors the per-user steps but puts cuenta_mst_CI_NT_m2
            ' where the row name was.
            Try
                If pasada_cierre(codigo_SIA_CI_NT_m2, num_part_CI_NT_m2) = True Then
                    If idioma = "English" Then
                        Dim array_hist(13) As String
                        array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                        array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                        array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                        array_hist(3) = "CLOSING TIME PAST" 'DESCRIPCION CODIGO SA
                        array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                        ' For example, account value "1001" with id 3 gives "1001 - (3)". A
                        ' Nothing account value concatenates as an empty string.
                        array_hist(5) = cuenta_mst_CI_NT_m2 & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                        array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                        array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                        array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                        array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                        array_hist(10) = "Automatic Dispatch System - No Procedure Selected Event" 'DESCRIPCION DEL EVENTO
                        array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                        array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                        hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                    Else
                        Dim array_hist(13) As String
                        array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                        array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                        array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                        array_hist(3) = "CIERRE PASADO DE HORARIO" 'DESCRIPCION CODIGO SA
                        array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                        array_hist(5) = cuenta_mst_CI_NT_m2 & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                        array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                        array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                        array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                        array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                        array_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado" 'DESCRIPCION DEL EVENTO
                        array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                        array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                        hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                    End If
                Else
                    ' Same as the branch above, except that slot 3 holds the alarm code rather
                    ' than the late-closing text.
                    If idioma = "English" Then
                        Dim array_hist(13) As String
                        array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                        array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                        array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                        array_hist(3) = cod_alarm_CI_NT_m2 'DESCRIPCION CODIGO SA
                        array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                        array_hist(5) = cuenta_mst_CI_NT_m2 & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                        array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                        array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                        array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                        array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                        array_hist(10) = "Automatic Dispatch System - No Procedure Selected Event" 'DESCRIPCION DEL EVENTO
                        array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                        array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                        hist_dat_id(array_hist) 'GUARDA EN HISTORICO
                    Else
                        Dim array_hist(13) As String
                        array_hist(0) = codigo_SIA_CI_NT_m2 'CODIGO EVENTO
                        array_hist(1) = num_part_CI_NT_m2 'NUMERO DE PARTICION
                        array_hist(2) = nom_cod_SIA_CI_NT_m2 'CODIGO DEL SISTEMA
                        array_hist(3) = cod_alarm_CI_NT_m2 'DESCRIPCION CODIGO SA
                        array_hist(4) = descrip_SIA_CI_NT_m2 'TIPO DE SISTEMA
                        array_hist(5) = cuenta_mst_CI_NT_m2 & " - (" & usr_id_CI_NT_m2 & ")" 'USUARIO INGRESO
                        array_hist(6) = linea_CI_NT_m2 'DESCRIPCION CODIGO EN TABLA SA
                        array_hist(7) = part_type_CI_NT_m2 'LINEA ZONA SA
                        array_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") 'HORA
                        array_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") 'FECHA
                        array_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado" 'DESCRIPCION DEL EVENTO
                        array_hist(11) = msj_whats_user1_CI_NT_m2 'PRIORIDAD
                        array_hist(12) = priority_CI_NT_m2 'ADITIONAL TEXT
                        hist_dat_id(array_hist) 'GUARDA EN HISTORICO

                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m2 -  " &
                           codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                           " num_part: " & num_part_CI_NT_m2 &
                           " codigo: " & nom_cod_SIA_CI_NT_m2 &
                           " particion:" & part_type_CI_NT_m2 &
                           " descrip: " & cuenta_mst_CI_NT_m2)
            End Try

            Try
                ' Runs whether or not the history step above failed.
                varios_cierre(codigo_SIA_CI_NT_m2, num_part_CI_NT_m2, linea_CI_NT_m2, part_type_CI_NT_m2) 'VARIOS CIERRE
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre 2 - codigo_SIA_CI_NT_m2 -  " &
                           codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                           " num_part: " & num_part_CI_NT_m2 &
                           " codigo: " & nom_cod_SIA_CI_NT_m2 &
                           " particion:" & part_type_CI_NT_m2 &
                           " descrip: " & cuenta_mst_CI_NT_m2)
            End Try

            ' Same layout as the per-user notification array. The only difference is that slot 6
            ' is built from the account value instead of a usuarios name.
            Dim array_whats_mail_sms_mns_2(14) As String
            array_whats_mail_sms_mns_2(0) = codigo_SIA_CI_NT_m2
            array_whats_mail_sms_mns_2(1) = linea_CI_NT_m2
            array_whats_mail_sms_mns_2(2) = part_type_CI_NT_m2
            array_whats_mail_sms_mns_2(3) = cod_alarm_CI_NT_m2
            array_whats_mail_sms_mns_2(4) = descrip_SIA_CI_NT_m2
            array_whats_mail_sms_mns_2(5) = nom_cod_SIA_CI_NT_m2
            array_whats_mail_sms_mns_2(6) = cuenta_mst_CI_NT_m2 & " - (" & usr_id_CI_NT_m2 & ")"
            array_whats_mail_sms_mns_2(7) = num_part_CI_NT_m2
            array_whats_mail_sms_mns_2(8) = usr_id_CI_NT_m2
            array_whats_mail_sms_mns_2(9) = ""
            array_whats_mail_sms_mns_2(10) = ""
            array_whats_mail_sms_mns_2(11) = array_whats_mail_sms_mns(0)
            array_whats_mail_sms_mns_2(12) = array_whats_mail_sms_mns(1)
            array_whats_mail_sms_mns_2(13) = array_whats_mail_sms_mns(2)

            ' Not reached after a matched user, because the jump at the per-user path bypasses it.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_whats_mail_sms_mns_2)
' Both the jump from a matched row and normal fall-through arrive here. The label is inside the
' outer Try, so the Finally still runs.
salir:
            If Not rs Is Nothing Then

                ' A State above 0 means the recordset is open. If Open never succeeded, the
                ' recordset stays closed and Close is skipped. The Filter is reset before closing.
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
            End If

        Catch ex As Exception
            ' Reached when Open, the parameter fallback or the cleanup at salir throws. The
            ' recordset is closed here too, before the error is logged.
            Err.Clear()
            If Not rs Is Nothing Then

                If rs.State > 0 Then
                    rs.Filter = ""

                    rs.Close()
                End If
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_NT_m2 -  " &
                       codigo_SIA_CI_NT_m2 & " - " & linea_CI_NT_m2 &
                       " num_part: " & num_part_CI_NT_m2 &
                       " codigo: " & nom_cod_SIA_CI_NT_m2 &
                       " particion:" & part_type_CI_NT_m2 &
                       " descrip: " & cuenta_mst_CI_NT_m2)
        Finally
            ' Runs on every path, including after GoTo salir and after the outer Catch, and drops
            ' the recordset reference.
            rs = Nothing
        End Try

    End Sub

End Class
