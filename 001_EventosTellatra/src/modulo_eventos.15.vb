' Handles one closing event for an account partition. It finds which user the closing code belongs
' to, records the event, runs the closing follow-up and starts a background notification thread.
' The method walks the usuarios rows for the account and partition. The first row accepted by
' us_zn1_id has its nombre put on the event, and a GoTo then skips the generic path. When no row
' matches, when the early checks reject the event, or when the user search throws, the same
' recording and notification steps run with descrip in place of the user name. Shared state read
' or written here includes the dbs connection, idioma and the thread_sms_whats field.
Imports System.Threading

Partial Public Class modulo_eventos

    ''' <summary>
    ''' Takes a single Object array so it can be handed over as one argument. The caller must supply
    ''' at least 16 elements (indices 0 to 15), because every position is read.
    ''' </summary>
    Private Sub cierre_CID(ByVal array_cierre_cid_m2() As Object)
        ' The unpacking runs before any Try. A short array therefore throws
        ' IndexOutOfRangeException to the caller instead of being logged here.
        Dim cuenta_mst As Object = array_cierre_cid_m2(0)
        Dim num_part As Object = array_cierre_cid_m2(1)
        Dim cod_cuenta As Object = array_cierre_cid_m2(2)
        Dim cierre_ok As Object = array_cierre_cid_m2(3)
        Dim cod_event As Object = array_cierre_cid_m2(4)
        Dim cod_cent As Object = array_cierre_cid_m2(5)
        Dim descrip As Object = array_cierre_cid_m2(6)
        Dim instalacion As Object = array_cierre_cid_m2(7)
        Dim zona As Object = array_cierre_cid_m2(8)
        Dim adic1 As Object = array_cierre_cid_m2(9)
        Dim adic2 As Object = array_cierre_cid_m2(10)
        Dim comando_config As Object = array_cierre_cid_m2(11)
        Dim eventos_in As Object = array_cierre_cid_m2(12)
        Dim modifi_group As Object = array_cierre_cid_m2(13)
        Dim modifi_cierre As Object = array_cierre_cid_m2(14)
        Dim zona_usuario As Object = array_cierre_cid_m2(15)
        Dim rsg As New ADODB.Recordset
        Dim rcs As ADODB.Recordset
        ' Declared with four slots, of which only the first three are set to empty strings.
        ' Nothing later in the method changes them, so notification slots 11 to 13 always carry
        ' empty strings.
        Dim variables_sms(3) As String
        variables_sms(0) = ""
        variables_sms(1) = ""
        variables_sms(2) = ""
        Try
            ' When the closing code is missing or not numeric, the user's own zone stands in for
            ' it. For example, cierre_ok "" gives Val 0, so with zona_usuario 5 the value 5 is
            ' used for both the user match and the record text.
            If Val(cierre_ok) = 0 And zona_usuario > 0 Then
                cierre_ok = zona_usuario
            End If
            ' An exception while opening this query is not inside the inner Try. It goes straight
            ' to the outer handler, so neither path records the event or starts a notification.
            rsg = New ADODB.Recordset
            ' Loads every usuarios row for the account and partition. The & "" turns Nothing into
            ' an empty string before Replace, and doubling single quotes keeps the value inside
            ' the SQL literal, so O'B becomes O''B.
            rsg.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Try
                ' The per-user search runs only when modifi_cierre is shorter than three
                ' characters, for example empty or two characters long. Longer values skip
                ' straight to the generic description-based path.
                If Len(modifi_cierre) < 3 Then
                    ' A False result from verifica_evento for this code pair also bypasses the
                    ' user search. The event is then still recorded and notified through the
                    ' generic path.
                    If verifica_evento(cod_cuenta, cod_event) = True Then
                        ' Scans rows in recordset order and stops at the first row whose usr
                        ' passes us_zn1_id for cierre_ok. Rows that fail are stepped past with
                        ' MoveNext at the bottom of the loop.
                        Do Until rsg.EOF
                            If us_zn1_id(rsg.Fields("usr").Value.ToString, cierre_ok) = True Then
                                Try
                                    rcs = New ADODB.Recordset
                                    ' Looks up adic1 in deshabilita_est. No row (EOF) sends the
                                    ' event to temp_dat_id_m2, and a row sends it directly to
                                    ' hist_dat_id with a timestamp and a fixed dispatch note.
                                    rcs.Open("select * from deshabilita_est where numero = '" & Replace(adic1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                    If rcs.EOF Then
                                        Try
                                            ' When pasada_cierre returns True for the account and
                                            ' partition, slot 3 carries a localized late-closing
                                            ' label instead of cod_event. Otherwise the raw event
                                            ' code is passed.
                                            If pasada_cierre(cuenta_mst, num_part) = True Then
                                                ' Only the exact value "English" selects the English
                                                ' label. Any other idioma value, including empty,
                                                ' gets the Spanish text.
                                                If idioma = "English" Then
                                                    ' Fifteen slots are allocated, slots 0 to 13 are
                                                    ' filled, and slot 14 stays Nothing. Slot 5 joins
                                                    ' the code with adic2, so E401 and 7 give "E401 -
                                                    ' (7)". Slot 6 joins the user name with cierre_ok,
                                                    ' for example "NAME - (3)". Slot 9 is the fixed
                                                    ' marker "C".
                                                    Dim array_temp_dat_id(14) As String
                                                    array_temp_dat_id(0) = cuenta_mst
                                                    array_temp_dat_id(1) = instalacion
                                                    array_temp_dat_id(2) = zona
                                                    array_temp_dat_id(3) = "CLOSING TIME PAST"
                                                    array_temp_dat_id(4) = cod_cent
                                                    array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                                                    array_temp_dat_id(6) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_temp_dat_id(7) = num_part
                                                    array_temp_dat_id(8) = adic1
                                                    array_temp_dat_id(9) = "C"
                                                    array_temp_dat_id(10) = comando_config
                                                    array_temp_dat_id(11) = eventos_in
                                                    array_temp_dat_id(12) = modifi_group
                                                    array_temp_dat_id(13) = ""
                                                    temp_dat_id_m2(array_temp_dat_id)
                                                Else
                                                    Dim array_temp_dat_id(14) As String
                                                    array_temp_dat_id(0) = cuenta_mst
                                                    array_temp_dat_id(1) = instalacion
                                                    array_temp_dat_id(2) = zona
                                                    array_temp_dat_id(3) = "CIERRE PASADO DE HORARIO"
                                                    array_temp_dat_id(4) = cod_cent
                                                    array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                                                    array_temp_dat_id(6) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_temp_dat_id(7) = num_part
                                                    array_temp_dat_id(8) = adic1
                                                    array_temp_dat_id(9) = "C"
                                                    array_temp_dat_id(10) = comando_config
                                                    array_temp_dat_id(11) = eventos_in
                                                    array_temp_dat_id(12) = modifi_group
                                                    array_temp_dat_id(13) = ""
                                                    temp_dat_id_m2(array_temp_dat_id)
                                                End If
                                            Else
                                                ' Not past closing time: the same fifteen-slot
                                                ' layout is sent with cod_event as the event text.
                                                ' Language does not matter in this branch, so it has
                                                ' no idioma check.
                                                Dim array_temp_dat_id(14) As String
                                                array_temp_dat_id(0) = cuenta_mst
                                                array_temp_dat_id(1) = instalacion
                                                array_temp_dat_id(2) = zona
                                                array_temp_dat_id(3) = cod_event
                                                array_temp_dat_id(4) = cod_cent
                                                array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                                                array_temp_dat_id(6) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                array_temp_dat_id(7) = num_part
                                                array_temp_dat_id(8) = adic1
                                                array_temp_dat_id(9) = "C"
                                                array_temp_dat_id(10) = comando_config
                                                array_temp_dat_id(11) = eventos_in
                                                array_temp_dat_id(12) = modifi_group
                                                array_temp_dat_id(13) = ""
                                                temp_dat_id_m2(array_temp_dat_id)
                                            End If
                                        Catch ex As Exception
                                            ' Err.Clear resets the legacy VB Err object alongside
                                            ' the structured catch. The failure is only logged,
                                            ' and varios_cierre below still runs because it has
                                            ' its own Try.
                                            Err.Clear()
                                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                        End Try
                                        Try
                                            ' Runs after the recording attempt whether that
                                            ' attempt succeeded or failed, using the account,
                                            ' partition, installation and zone.
                                            varios_cierre(cuenta_mst, num_part, instalacion, zona)
                                        Catch ex As Exception
                                            Err.Clear()
                                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                        End Try
                                    Else
                                        Try
                                            If pasada_cierre(cuenta_mst, num_part) = True Then
                                                If idioma = "English" Then
                                                    ' History records use fourteen slots: slots 0 to 12
                                                    ' are filled and slot 13 stays Nothing. The field
                                                    ' order differs from the temp_dat_id_m2 array:
                                                    ' partition is slot 1, the code is slot 2 without
                                                    ' adic2, and adic1 is not included.
                                                    Dim array_hist_dat_id(13) As String
                                                    array_hist_dat_id(0) = cuenta_mst
                                                    array_hist_dat_id(1) = num_part
                                                    array_hist_dat_id(2) = cod_cuenta
                                                    array_hist_dat_id(3) = "CLOSING TIME PAST"
                                                    array_hist_dat_id(4) = cod_cent
                                                    array_hist_dat_id(5) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_hist_dat_id(6) = instalacion
                                                    array_hist_dat_id(7) = zona
                                                    ' Converting Now to UTC and back gives the local
                                                    ' clock time. It is formatted as 24-hour HH:mm:ss
                                                    ' here and as day-first dd/MM/yyyy on the next line.
                                                    array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                                    array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                                    ' Slot 10 holds a fixed dispatch note in the
                                                    ' selected language. Only this text and the slot 3
                                                    ' label change between the English and Spanish
                                                    ' branches.
                                                    array_hist_dat_id(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                                    array_hist_dat_id(11) = eventos_in
                                                    array_hist_dat_id(12) = modifi_group
                                                    hist_dat_id(array_hist_dat_id)
                                                Else
                                                    Dim array_hist_dat_id(13) As String
                                                    array_hist_dat_id(0) = cuenta_mst
                                                    array_hist_dat_id(1) = num_part
                                                    array_hist_dat_id(2) = cod_cuenta
                                                    array_hist_dat_id(3) = "CIERRE PASADO DE HORARIO"
                                                    array_hist_dat_id(4) = cod_cent
                                                    array_hist_dat_id(5) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_hist_dat_id(6) = instalacion
                                                    array_hist_dat_id(7) = zona
                                                    array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                                    array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                                    array_hist_dat_id(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                                    array_hist_dat_id(11) = eventos_in
                                                    array_hist_dat_id(12) = modifi_group
                                                    hist_dat_id(array_hist_dat_id)
                                                End If
                                            Else
                                                ' When the closing is not late, the language choice
                                                ' still applies, but only to the dispatch note in
                                                ' slot 10. Slot 3 keeps the raw cod_event in both
                                                ' languages.
                                                If idioma = "English" Then
                                                    Dim array_hist_dat_id(13) As String
                                                    array_hist_dat_id(0) = cuenta_mst
                                                    array_hist_dat_id(1) = num_part
                                                    array_hist_dat_id(2) = cod_cuenta
                                                    array_hist_dat_id(3) = cod_event
                                                    array_hist_dat_id(4) = cod_cent
                                                    array_hist_dat_id(5) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_hist_dat_id(6) = instalacion
                                                    array_hist_dat_id(7) = zona
                                                    array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                                    array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                                    array_hist_dat_id(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                                    array_hist_dat_id(11) = eventos_in
                                                    array_hist_dat_id(12) = modifi_group
                                                    hist_dat_id(array_hist_dat_id)
                                                Else
                                                    Dim array_hist_dat_id(13) As String
                                                    array_hist_dat_id(0) = cuenta_mst
                                                    array_hist_dat_id(1) = num_part
                                                    array_hist_dat_id(2) = cod_cuenta
                                                    array_hist_dat_id(3) = cod_event
                                                    array_hist_dat_id(4) = cod_cent
                                                    array_hist_dat_id(5) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                                    array_hist_dat_id(6) = instalacion
                                                    array_hist_dat_id(7) = zona
                                                    array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                                    array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                                    array_hist_dat_id(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                                    array_hist_dat_id(11) = eventos_in
                                                    array_hist_dat_id(12) = modifi_group
                                                    hist_dat_id(array_hist_dat_id)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID")
                                        End Try
                                        Try
                                            ' Same follow-up as in the no-row branch.
                                            ' varios_cierre runs whichever table received the
                                            ' event.
                                            varios_cierre(cuenta_mst, num_part, instalacion, zona)
                                        Catch ex As Exception
                                            Err.Clear()
                                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID")
                                        End Try
                                    End If
                                    ' State 0 is the ADO closed state, so Close is called only on
                                    ' a recordset that actually opened. A failed Open leaves the
                                    ' object closed, and calling Close on it would throw.
                                    If rcs IsNot Nothing Then
                                        If rcs.State > 0 Then
                                            rcs.Close()
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Exceptions from the deshabilita_est lookup, recording or
                                    ' cleanup end up here and are logged. The matched user
                                    ' still gets the notification thread below.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Deshabilita Est - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
                                Finally
                                    ' Clearing the reference in Finally means a failed lookup
                                    ' cannot leave this rcs behind for the generic path, which
                                    ' creates its own recordset.
                                    rcs = Nothing
                                End Try
                                ' The notification payload uses the bare cod_cuenta in slot 5 and
                                ' the raw cierre_ok in slot 8. Slots 9 to 13 are empty strings,
                                ' and slot 14 stays Nothing.
                                Dim array_group(14) As String
                                array_group(0) = cuenta_mst
                                array_group(1) = instalacion
                                array_group(2) = zona
                                array_group(3) = cod_event
                                array_group(4) = cod_cent
                                array_group(5) = cod_cuenta
                                array_group(6) = rsg.Fields("nombre").Value.ToString & " - (" & cierre_ok & ")"
                                array_group(7) = num_part
                                array_group(8) = cierre_ok
                                array_group(9) = ""
                                array_group(10) = ""
                                array_group(11) = variables_sms(0)
                                array_group(12) = variables_sms(1)
                                array_group(13) = variables_sms(2)
                                ' Each call replaces the shared thread_sms_whats field with a new
                                ' thread and does not wait for it. An earlier notification thread
                                ' keeps running after its reference is overwritten.
                                thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
                                thread_sms_whats.Start(array_group)
                                ' Jumps past the rest of this Try and the whole description-based
                                ' path to the common cleanup label. A matched user therefore
                                ' produces exactly one record and one notification from this
                                ' method.
                                GoTo ya_verifiqué
                            End If
                            ' Reached only for rows that us_zn1_id rejected. After the last row,
                            ' EOF ends the loop and control falls into the generic path.
                            rsg.MoveNext()
                        Loop
                    End If
                End If
                ' Reached when no user matched or an early check skipped the search. rsg is closed
                ' here because the generic path below does not read it.
                If rsg IsNot Nothing Then
                    If rsg.State > 0 Then
                        rsg.Filter = ""
                        rsg.Close()
                    End If
                End If
            Catch ex As Exception
                ' A failure anywhere in the user search is logged and then control continues into
                ' the generic path. The event is still recorded and notified using descrip, even
                ' if some steps for a matched user had already run.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_m2 - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
            End Try
            ' Generic path: the same deshabilita_est check, pasada_cierre label choice and
            ' varios_cierre call as above. descrip takes the place of the usuarios nombre in every
            ' record and in the notification.
            Try
                rcs = New ADODB.Recordset
                rcs.Open("select * from deshabilita_est where numero = '" & Replace(adic1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rcs.EOF Then
                    Try
                        If pasada_cierre(cuenta_mst, num_part) = True Then
                            If idioma = "English" Then
                                Dim array_temp_dat_id(14) As String
                                array_temp_dat_id(0) = cuenta_mst
                                array_temp_dat_id(1) = instalacion
                                array_temp_dat_id(2) = zona
                                array_temp_dat_id(3) = "CLOSING TIME PAST"
                                array_temp_dat_id(4) = cod_cent
                                array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                                ' With no user row involved, slot 6 is built from the event
                                ' description, so "ALARM" with cierre_ok 3 gives "ALARM - (3)".
                                array_temp_dat_id(6) = descrip & " - (" & cierre_ok & ")"
                                array_temp_dat_id(7) = num_part
                                array_temp_dat_id(8) = adic1
                                array_temp_dat_id(9) = "C"
                                array_temp_dat_id(10) = comando_config
                                array_temp_dat_id(11) = eventos_in
                                array_temp_dat_id(12) = modifi_group
                                array_temp_dat_id(13) = ""
                                temp_dat_id_m2(array_temp_dat_id)
                            Else
                                Dim array_temp_dat_id(14) As String
                                array_temp_dat_id(0) = cuenta_mst
                                array_temp_dat_id(1) = instalacion
                                array_temp_dat_id(2) = zona
                                array_temp_dat_id(3) = "CIERRE PASADO DE HORARIO"
                                array_temp_dat_id(4) = cod_cent
                                array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                                array_temp_dat_id(6) = descrip & " - (" & cierre_ok & ")"
                                array_temp_dat_id(7) = num_part
                                array_temp_dat_id(8) = adic1
                                array_temp_dat_id(9) = "C"
                                array_temp_dat_id(10) = comando_config
                                array_temp_dat_id(11) = eventos_in
                                array_temp_dat_id(12) = modifi_group
                                array_temp_dat_id(13) = ""
                                temp_dat_id_m2(array_temp_dat_id)
                            End If
                        Else
                            Dim array_temp_dat_id(14) As String
                            array_temp_dat_id(0) = cuenta_mst
                            array_temp_dat_id(1) = instalacion
                            array_temp_dat_id(2) = zona
                            array_temp_dat_id(3) = cod_event
                            array_temp_dat_id(4) = cod_cent
                            array_temp_dat_id(5) = cod_cuenta & " - (" & adic2 & ")"
                            array_temp_dat_id(6) = descrip & " - (" & cierre_ok & ")"
                            array_temp_dat_id(7) = num_part
                            array_temp_dat_id(8) = adic1
                            array_temp_dat_id(9) = "C"
                            array_temp_dat_id(10) = comando_config
                            array_temp_dat_id(11) = eventos_in
                            array_temp_dat_id(12) = modifi_group
                            array_temp_dat_id(13) = ""
                            temp_dat_id_m2(array_temp_dat_id)
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
                    End Try
                    Try
                        varios_cierre(cuenta_mst, num_part, instalacion, zona)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
                    End Try
                Else
                    Try
                        ' As in the user path, hist_dat_id receives the fourteen-slot layout with
                        ' a local timestamp. Slot 5 now holds the description instead of a user
                        ' name.
                        If pasada_cierre(cuenta_mst, num_part) = True Then
                            If idioma = "English" Then
                                Dim array_hist_dat_id(13) As String
                                array_hist_dat_id(0) = cuenta_mst
                                array_hist_dat_id(1) = num_part
                                array_hist_dat_id(2) = cod_cuenta
                                array_hist_dat_id(3) = "CLOSING TIME PAST"
                                array_hist_dat_id(4) = cod_cent
                                array_hist_dat_id(5) = descrip & " - (" & cierre_ok & ")"
                                array_hist_dat_id(6) = instalacion
                                array_hist_dat_id(7) = zona
                                array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                array_hist_dat_id(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                array_hist_dat_id(11) = eventos_in
                                array_hist_dat_id(12) = modifi_group
                                hist_dat_id(array_hist_dat_id)
                            Else
                                Dim array_hist_dat_id(13) As String
                                array_hist_dat_id(0) = cuenta_mst
                                array_hist_dat_id(1) = num_part
                                array_hist_dat_id(2) = cod_cuenta
                                array_hist_dat_id(3) = "CIERRE PASADO DE HORARIO"
                                array_hist_dat_id(4) = cod_cent
                                array_hist_dat_id(5) = descrip & " - (" & cierre_ok & ")"
                                array_hist_dat_id(6) = instalacion
                                array_hist_dat_id(7) = zona
                                array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                array_hist_dat_id(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                array_hist_dat_id(11) = eventos_in
                                array_hist_dat_id(12) = modifi_group
                                hist_dat_id(array_hist_dat_id)
                            End If
                        Else
                            If idioma = "English" Then
                                Dim array_hist_dat_id(13) As String
                                array_hist_dat_id(0) = cuenta_mst
                                array_hist_dat_id(1) = num_part
                                array_hist_dat_id(2) = cod_cuenta
                                array_hist_dat_id(3) = cod_event
                                array_hist_dat_id(4) = cod_cent
                                array_hist_dat_id(5) = descrip & " - (" & cierre_ok & ")"
                                array_hist_dat_id(6) = instalacion
                                array_hist_dat_id(7) = zona
                                array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                array_hist_dat_id(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                array_hist_dat_id(11) = eventos_in
                                array_hist_dat_id(12) = modifi_group
                                hist_dat_id(array_hist_dat_id)
                            Else
                                Dim array_hist_dat_id(13) As String
                                array_hist_dat_id(0) = cuenta_mst
                                array_hist_dat_id(1) = num_part
                                array_hist_dat_id(2) = cod_cuenta
                                array_hist_dat_id(3) = cod_event
                                array_hist_dat_id(4) = cod_cent
                                array_hist_dat_id(5) = descrip & " - (" & cierre_ok & ")"
                                array_hist_dat_id(6) = instalacion
                                array_hist_dat_id(7) = zona
                                array_hist_dat_id(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                array_hist_dat_id(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                array_hist_dat_id(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                array_hist_dat_id(11) = eventos_in
                                array_hist_dat_id(12) = modifi_group
                                hist_dat_id(array_hist_dat_id)
                            End If
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
                    End Try
                    Try
                        ' Runs after the history attempt, even when that attempt threw and was
                        ' logged.
                        varios_cierre(cuenta_mst, num_part, instalacion, zona)
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
                    End Try
                End If
                ' Closes rcs only when it opened, for the same reason as in the user path. The
                ' Finally below clears the reference in every case.
                If rcs IsNot Nothing Then
                    If rcs.State > 0 Then
                        rcs.Close()
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Deshabilita Est - Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
            Finally
                rcs = Nothing
            End Try
            ' Same fifteen-slot layout as the matched-user notification, except that slot 6 uses
            ' descrip. It is started on a new thread that replaces the shared field again.
            Dim array_group_sms(14) As String
            array_group_sms(0) = cuenta_mst
            array_group_sms(1) = instalacion
            array_group_sms(2) = zona
            array_group_sms(3) = cod_event
            array_group_sms(4) = cod_cent
            array_group_sms(5) = cod_cuenta
            array_group_sms(6) = descrip & " - (" & cierre_ok & ")"
            array_group_sms(7) = num_part
            array_group_sms(8) = cierre_ok
            array_group_sms(9) = ""
            array_group_sms(10) = ""
            array_group_sms(11) = variables_sms(0)
            array_group_sms(12) = variables_sms(1)
            array_group_sms(13) = variables_sms(2)
            thread_sms_whats = New Thread(New ParameterizedThreadStart(AddressOf verifica_group_sms_mail_notify))
            thread_sms_whats.Start(array_group_sms)
' Common exit for both paths. rsg may already be closed by this point, which the State check
' allows for.
ya_verifiqué:
            If rsg IsNot Nothing Then
                If rsg.State > 0 Then
                    rsg.Filter = ""
                    rsg.Close()
                End If
            End If
        Catch ex As Exception
            ' Catches failures outside the inner handlers, such as a failed usuarios query or an
            ' error while starting the generic notification thread. rsg is closed here as well
            ' before logging.
            Err.Clear()
            If rsg IsNot Nothing Then
                If rsg.State > 0 Then
                    rsg.Filter = ""
                    rsg.Close()
                End If
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Cierre_CID - " & cuenta_mst & " - " & instalacion & " num_part: " & num_part & " codigo: " & cod_cuenta & " particion:" & zona & " descrip: " & descrip)
            ' Besides the error log, writes a short entry naming the method and the code to the
            ' eventlog_control log.
            eventlog_control.WriteEntry("Module2.2 - Cierre_CID " & cod_cuenta)
        Finally
            ' Releases the recordset reference on every exit: normal completion, the GoTo path or
            ' a caught exception.
            rsg = Nothing
        End Try
    End Sub

End Class
