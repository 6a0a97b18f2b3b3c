Partial Module Module2_8

    ''' <summary>
    ''' Routes one alarm event, passed as a 33-slot object array, through the zone table, the
    ''' history or pending queue, notifications, the GPS register and the autotest timer. The event
    ''' is first matched to the first row of zonas for its account and partition that us_zn1_id
    ''' accepts. An inactive match is written to history only; an active match is queued or logged
    ''' depending on deshabilita_est and also starts a notification thread. When no zone row was
    ''' processed, a non-empty CAMPO_ESPECIAL_DIR hands the event to baston_gprs; otherwise the same
    ''' queue-or-history choice and notification run with the event's own description. Unless the
    ''' matched zone was inactive, a non-empty LONGITUD then upserts gps_reg, and finally any
    ''' autotest row whose sincronico is False gets its timer reset.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m8() As Object)
        'OBJECT
        Dim CUENTA_MST As Object = array_alarm_m8(0)
        ' The array is unpacked before any Try, so a caller passing fewer than 33 elements gets an
        ' IndexOutOfRangeException from this method instead of having it logged by the handler at
        ' the end.
        Dim NUM_PART As Object = array_alarm_m8(1)
        Dim CODIGO As Object = array_alarm_m8(2)
        Dim ZONA As Object = array_alarm_m8(3)
        Dim TIPO As Object = array_alarm_m8(4)
        Dim ZONA_INT As Object = array_alarm_m8(5)
        Dim DESCRIPCION As Object = array_alarm_m8(6)
        Dim NOM_CUENTA As Object = array_alarm_m8(7)
        Dim PARTICION As Object = array_alarm_m8(8)
        Dim USUARIO As Object = array_alarm_m8(9)
        Dim CAMPO_ESPECIAL_DIR As Object = array_alarm_m8(10)
        Dim COD_ALARMA As Object = array_alarm_m8(11)
        Dim C_BATERIA As Object = array_alarm_m8(12)
        Dim RECEPTOR As Object = array_alarm_m8(13)
        Dim LINEA As Object = array_alarm_m8(14)
        Dim SEQUIA As Object = array_alarm_m8(15)
        Dim CAMPO_ESPECIAL As Object = array_alarm_m8(16)
        Dim FECHA_D As Object = array_alarm_m8(17)
        Dim HORA_D As Object = array_alarm_m8(18)
        Dim LONGITUD As Object = array_alarm_m8(19)
        Dim LATITUD As Object = array_alarm_m8(20)
        Dim ID_DISP As Object = array_alarm_m8(21)
        Dim ore As Object = array_alarm_m8(22)
        Dim min As Object = array_alarm_m8(23)
        Dim seg As Object = array_alarm_m8(24)
        Dim d As Object = array_alarm_m8(25)
        Dim YY As Object = array_alarm_m8(26)
        Dim m As Object = array_alarm_m8(27)
        Dim COD_N As Object = array_alarm_m8(28)
        Dim TIPO_N As Object = array_alarm_m8(29)
        Dim ID_DISP_N As Object = array_alarm_m8(30)
        Dim ZONA_N As Object = array_alarm_m8(31)
        Dim DESCRIPCION_N As Object = array_alarm_m8(32)


        'SEMAFORO RECORDSET
        Dim usr_zonas As New ADODB.Recordset
        ' Holds camera link, user and password, in that order. The slots start empty and are
        ' filled only from a matched active zone, so the no-zone path below always sends blanks in
        ' slots 11 to 13.
        Dim arrayRepro(3) As String
        arrayRepro(0) = ""
        arrayRepro(1) = ""
        arrayRepro(2) = ""
        '**************************************
        Dim auton_sn As New ADODB.Recordset

        Dim CAMERA_URL As String = ""

        ' Concatenating with an empty string turns Nothing into empty text, then each single quote
        ' is doubled so values can sit inside quoted SQL literals; for example O'Brien becomes
        ' O''Brien.
        Dim sql_txt As Func(Of Object, String) = Function(valor) CStr("" & valor).Replace("'", "''")

        ' Every database step below shares this handler, so a failure in one step skips all the
        ' later ones, including the GPS update and the autotest reset.
        Dim RsGps As New ADODB.Recordset
        Try

            Dim descrip_zona As String = ""
            Dim zona_inactiva As Boolean = False
            Dim zona_procesada As Boolean = False

            ' A failure here is swallowed and descrip_zona stays empty, so descriptions built
            ' later just lack the extra suffix.
            Try
                '**** VERIFICA GRUPO Y ZONA ESPECIAL ****
                descrip_zona = mensaje_bosch(CUENTA_MST, NUM_PART, ore, min, seg, d, YY, m, COD_N, TIPO_N, ID_DISP_N, ZONA_N, DESCRIPCION_N)
            Catch ex As Exception
                Err.Clear()
            End Try
            '**************************************

            Try
                ' On failure CAMERA_URL stays empty and is still passed to the pending-queue call.
                CAMERA_URL = verifica_camera_ip_m8(CUENTA_MST, ZONA)
            Catch ex As Exception
                Err.Clear()
            End Try


            'CARGA RECORDSET
            usr_zonas = New ADODB.Recordset
            ' Loads every zone row of this account and partition; the loop below scans them in
            ' recordset order and stops at the first accepted row.
            usr_zonas.Open("select * from zonas where cuenta_mst = '" & sql_txt(CUENTA_MST) & "' and num_part = '" & sql_txt(NUM_PART) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            '***    SEMAFORO Y HISTORIAL    ***
            If Len(CAMPO_ESPECIAL) < 3 Then
                ' Zone matching runs only for a short CAMPO_ESPECIAL (fewer than 3 characters,
                ' Nothing counting as 0), an event accepted by verifica_evento and SEQUIA False;
                ' failing any of these leads straight to the no-zone path.
                If verifica_evento(CODIGO, TIPO) = True Then
                    If SEQUIA = False Then
                        While Not usr_zonas.EOF
                            ' CInt throws on a zone value that is not numeric, which aborts the
                            ' whole event into the outer handler.
                            If us_zn1_id(CInt(usr_zonas.Fields!zona.Value.ToString), ZONA) = True Then
                                ' The flag is compared as text, so only the exact string "True"
                                ' marks the zone inactive.
                                If usr_zonas.Fields!inactiva.Value.ToString = "True" Then
                                    If idioma = "English" Then
                                        hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, "Deactivate - " & usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", RECEPTOR, LINEA, vbNullString})
                                    Else
                                        hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, "Desactivada - " & usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", RECEPTOR, LINEA, vbNullString})
                                    End If
                                    ' Setting this flag later skips the no-zone path and the GPS
                                    ' update; only the autotest step still runs.
                                    zona_inactiva = True
                                Else

                                    'verifica si trackea
                                    Dim rs_dS As New ADODB.Recordset
                                    ' A row in deshabilita_est for this USUARIO decides the
                                    ' routing: no row sends the event to temp_dat_id_m8 with
                                    ' status "A", a row sends it to history with the
                                    ' automatic-dispatch text in the configured language.
                                    rs_dS.Open("select * from deshabilita_est where numero = '" & sql_txt(USUARIO) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_dS.EOF = True Then
                                        temp_dat_id_m8({CUENTA_MST, NOM_CUENTA, PARTICION, TIPO, ZONA_INT, CODIGO & " - (" & COD_ALARMA & ")", usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")", NUM_PART, USUARIO, "A", C_BATERIA, RECEPTOR, LINEA, CAMERA_URL, vbNullString})

                                    ElseIf idioma = "English" Then
                                        hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", RECEPTOR, LINEA, vbNullString})
                                    Else
                                        hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", RECEPTOR, LINEA, vbNullString})
                                    End If
                                    ' Closed only on this path; an exception between Open and here
                                    ' leaves the recordset to the garbage collector.
                                    rs_dS.Close()

                                    'AUDIO Y IMAGEN ZONIFICADO

                                    If IsDBNull(usr_zonas.Fields!url_cam.Value) = False Then  'guardo URL para camara
                                        ' Each camera field overrides its blank default only when
                                        ' it is neither DBNull nor an empty string.
                                        If usr_zonas.Fields!url_cam.Value.ToString <> "" Then
                                            arrayRepro(0) = usr_zonas.Fields!url_cam.Value.ToString
                                        End If
                                    End If
                                    If IsDBNull(usr_zonas.Fields!url_user.Value) = False Then  'Guardo user para camara
                                        If usr_zonas.Fields!url_user.Value.ToString <> "" Then
                                            arrayRepro(1) = usr_zonas.Fields!url_user.Value.ToString
                                        End If
                                    End If
                                    If IsDBNull(usr_zonas.Fields!url_pass.Value) = False Then  'Guardo pass para camara
                                        If usr_zonas.Fields!url_pass.Value.ToString <> "" Then
                                            arrayRepro(2) = usr_zonas.Fields!url_pass.Value.ToString
                                        End If
                                    End If

                                    '#############################
                                    ' EVENTOS CON THREADS SMS WHATSAPP
                                    Dim array(14) As String
                                    ' Slot order is the contract with
                                    ' verify_group_sms_mail_notify's argument layout: 0 to 8
                                    ' describe the event, 9 and 10 are longitude then latitude, 11
                                    ' to 13 are the camera fields. Dim array(14) makes 15 slots,
                                    ' and slot 14 is left Nothing.
                                    array(0) = CUENTA_MST  '@ 0
                                    array(1) = NOM_CUENTA  '1
                                    array(2) = PARTICION   '2
                                    array(3) = TIPO        '3
                                    array(4) = ZONA_INT    '4
                                    array(5) = CODIGO      '5
                                    array(6) = usr_zonas.Fields!descripcion.Value.ToString & descrip_zona & " - (" & ZONA & ")"   '6
                                    array(7) = NUM_PART    '7
                                    array(8) = ZONA        '8
                                    array(9) = LONGITUD    '9
                                    array(10) = LATITUD    '10
                                    array(11) = arrayRepro(0)  ' link para camaras 
                                    array(12) = arrayRepro(1)  ' user link camaras
                                    array(13) = arrayRepro(2)  ' pass link camaras
                                    ' Only the latest thread is kept in the shared
                                    ' thread_sms_whats field. This method neither waits for nor
                                    ' checks it, so notifications may still be running after it
                                    ' returns.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array)
                                    '#############################
                                    zona_procesada = True
                                End If
                                ' The loop ends at the first zone accepted by us_zn1_id, active or
                                ' inactive, so later matching rows are never used.
                                Exit While
                            End If
                            usr_zonas.MoveNext()
                        End While
                    End If
                End If
            End If

            ' Reached either after an active zone was handled (zona_procesada True) or when no
            ' zone matched. Only the second case enters the block below; the first still continues
            ' to the GPS step.
            If zona_inactiva = False Then
                If zona_procesada = False Then
                    ' A non-empty CAMPO_ESPECIAL_DIR gives the whole no-zone handling to
                    ' baston_gprs, and no history, queue or notification call is made here.
                    If CAMPO_ESPECIAL_DIR <> "" Then
                        Call baston_gprs(CUENTA_MST, NOM_CUENTA, NUM_PART, CODIGO, ZONA, CAMPO_ESPECIAL_DIR, USUARIO, TIPO, ZONA_INT, DESCRIPCION, PARTICION, COD_ALARMA, C_BATERIA, RECEPTOR, LINEA, SEQUIA, FECHA_D, HORA_D, LONGITUD, LATITUD)
                        ' The GPS lookup below then keys on CAMPO_ESPECIAL_DIR when the event
                        ' carried no device id.
                        If ID_DISP = "" Then ID_DISP = CAMPO_ESPECIAL_DIR
                    Else
                        '###############################################
                        'ALARMA SI TRACKEA INDISTINTO ZONA O GENERAL
                        Dim rs_dS As New ADODB.Recordset
                        ' Same queue-or-history routing as the matched-zone path, but the
                        ' description comes from the event's DESCRIPCION instead of the zone row.
                        rs_dS.Open("select * from deshabilita_est where numero = '" & sql_txt(USUARIO) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_dS.EOF = True Then
                            temp_dat_id_m8({CUENTA_MST, NOM_CUENTA, PARTICION, TIPO, ZONA_INT, CODIGO & " - (" & COD_ALARMA & ")", DESCRIPCION & descrip_zona & " - (" & ZONA & ")", NUM_PART, USUARIO, "A", C_BATERIA, RECEPTOR, LINEA, CAMERA_URL, vbNullString})
                        ElseIf idioma = "English" Then
                            hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, DESCRIPCION & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", RECEPTOR, LINEA, vbNullString})
                        Else
                            hist_dat_id_m8({CUENTA_MST, NUM_PART, CODIGO, TIPO, ZONA_INT, DESCRIPCION & descrip_zona & " - (" & ZONA & ")", NOM_CUENTA, PARTICION, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", RECEPTOR, LINEA, vbNullString})
                        End If
                        rs_dS.Close()
                        '###############################################

                        Dim arr_parame(14) As String
                        ' Same slot layout as the matched-zone array; slots 11 to 13 are still
                        ' their empty defaults here because no zone row was read.
                        arr_parame(0) = CUENTA_MST
                        arr_parame(1) = NOM_CUENTA
                        arr_parame(2) = PARTICION
                        arr_parame(3) = TIPO
                        arr_parame(4) = ZONA_INT
                        arr_parame(5) = CODIGO
                        arr_parame(6) = DESCRIPCION & descrip_zona & " - (" & ZONA & ")"
                        arr_parame(7) = NUM_PART
                        arr_parame(8) = ZONA
                        arr_parame(9) = LONGITUD
                        arr_parame(10) = LATITUD
                        arr_parame(11) = arrayRepro(0)    ' link para camaras 
                        arr_parame(12) = arrayRepro(1)    ' user link camaras
                        arr_parame(13) = arrayRepro(2)     ' pass link camaras
                        '#############################
                        ' EVENTOS CON THREADS SMS WHATSAPP
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_parame)
                        '#############################
                    End If
                End If

                '-----------------------------------------------------
                'GpsReg
                If LONGITUD <> "" Then
                    ' The row is found by device id when there is one, otherwise by account, so
                    ' one account without device ids shares a single gps_reg row.
                    If ID_DISP <> "" Then
                        RsGps.Open("select id_disp from gps_reg where id_disp = '" & sql_txt(ID_DISP) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        RsGps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_txt(CUENTA_MST) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                    ' No existing row means an insert. Otherwise the row is updated under the same
                    ' key used for the lookup, so the position, times and event fields are
                    ' overwritten with the newest event.
                    If RsGps.EOF = True Then
                        ' DateTime.Parse on hora_mon and HORA_D throws on text it cannot read,
                        ' which sends the event to the outer handler before gps_reg is written and
                        ' before the autotest reset.
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & sql_txt(Module1.fecha_mon) & "','" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "','" & sql_txt(FECHA_D) & "','" & Format(DateTime.Parse(HORA_D), "HH:mm:ss") & "','" & sql_txt(NOM_CUENTA) & "','" & sql_txt(PARTICION) & "','" & sql_txt(TIPO) & "','" & sql_txt(CODIGO) & "','" & sql_txt(DESCRIPCION) & "','" & sql_txt(NUM_PART) & "','" & sql_txt(CUENTA_MST) & "','" & sql_txt(ZONA_INT) & "','" & sql_txt(LATITUD) & "','" & sql_txt(LONGITUD) & "','" & sql_txt(RECEPTOR) & "','" & sql_txt(LINEA) & "','" & sql_txt(ID_DISP) & "')")
                    ElseIf ID_DISP <> "" Then
                        dbs.Execute("update gps_reg set cuenta_mst = '" & sql_txt(CUENTA_MST) & "',nom_cuenta = '" & sql_txt(NOM_CUENTA) & "',num_part = '" & sql_txt(NUM_PART) & "',particion = '" & sql_txt(PARTICION) & "', fecha = '" & sql_txt(Module1.fecha_mon) & "',hora = '" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt(FECHA_D) & "',hora_d = '" & Format(DateTime.Parse(HORA_D), "HH:mm:ss") & "',latitud = '" & sql_txt(LATITUD) & "',longitud = '" & sql_txt(LONGITUD) & "',tipo = '" & sql_txt(TIPO) & "',codigo = '" & sql_txt(CODIGO) & "', descripcion = '" & sql_txt(DESCRIPCION) & "', id_disp = '" & sql_txt(ID_DISP) & "' where  id_disp = '" & sql_txt(ID_DISP) & "'")
                    Else
                        ' This update matches every gps_reg row of the account, all rows that
                        ' carried no device id in the lookup.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_txt(CUENTA_MST) & "',nom_cuenta = '" & sql_txt(NOM_CUENTA) & "',num_part = '" & sql_txt(NUM_PART) & "',particion = '" & sql_txt(PARTICION) & "', fecha = '" & sql_txt(Module1.fecha_mon) & "',hora = '" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt(FECHA_D) & "',hora_d = '" & Format(DateTime.Parse(HORA_D), "HH:mm:ss") & "',latitud = '" & sql_txt(LATITUD) & "',longitud = '" & sql_txt(LONGITUD) & "',tipo = '" & sql_txt(TIPO) & "',codigo = '" & sql_txt(CODIGO) & "', descripcion = '" & sql_txt(DESCRIPCION) & "', id_disp = '" & sql_txt(ID_DISP) & "' where cuenta_mst = '" & sql_txt(CUENTA_MST) & "'")
                    End If

                    RsGps.Close()

                    '@ restrospectivo gps para coordenadas actuales
                    Call hist_dat_gps({CUENTA_MST, NUM_PART, NOM_CUENTA, PARTICION, HORA_D, FECHA_D, LATITUD, LONGITUD, CODIGO, TIPO, DESCRIPCION, ZONA_INT, RECEPTOR, LINEA, ID_DISP, vbNullString})
                End If
            End If

            ' Runs for every event that reaches this point, whatever the zone outcome, restarting
            ' the account's periodic test timer.
            auton_sn.Open("select * from autotest where cuenta_mst = '" & sql_txt(CUENTA_MST) & "' and num_part = '" & sql_txt(NUM_PART) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not auton_sn.EOF = True Then
                If Not IsDBNull(auton_sn.Fields!sincronico.Value) Then
                    ' Only rows with sincronico exactly "False" are reset: temp1 back to '0' and
                    ' hor_ini and fecha to the current local time. DBNull and any other value
                    ' leave the row unchanged.
                    If auton_sn.Fields!sincronico.Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(CUENTA_MST) & "' and num_part = '" & sql_txt(NUM_PART) & "'")
                    End If
                End If
            End If
            '*************************************************
            If Not auton_sn Is Nothing Then
                ' The state check avoids calling Close on a recordset that never opened, which
                ' would throw.
                If auton_sn.State > ADODB.ObjectStateEnum.adStateClosed Then
                    auton_sn.Close()
                End If
                auton_sn = Nothing
            End If

            '-------------------------------------------
            '**** LIBERA MEMORIA *****
            If Not usr_zonas Is Nothing Then
                If usr_zonas.State > ADODB.ObjectStateEnum.adStateClosed Then
                    usr_zonas.Close()
                End If
                usr_zonas = Nothing
            End If

        Catch ex As Exception
            ' Both recordsets are released here because the failing step may have opened either
            ' one, neither or both.
            Err.Clear()
            If RsGps IsNot Nothing AndAlso RsGps.State > 0 Then RsGps.Close()
            '***** LIBERA MEMORIA ********
            If Not usr_zonas Is Nothing Then
                If usr_zonas.State > ADODB.ObjectStateEnum.adStateClosed Then
                    usr_zonas.Close()
                End If
                usr_zonas = Nothing
            End If
            If Not auton_sn Is Nothing Then
                If auton_sn.State > ADODB.ObjectStateEnum.adStateClosed Then
                    auton_sn.Close()
                End If
                auton_sn = Nothing
            End If
            '*****************************
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            ' The label text is the same whichever step failed; the account, partition, code and
            ' description identify the event.
            errors_log(ex.Message, "Servidor - Module2.8 - hist_dat_gps" & CUENTA_MST & " - " & NOM_CUENTA & " num_part: " & NUM_PART & " codigo: " & CODIGO & " particion:" & PARTICION & " descrip: " & DESCRIPCION)
        End Try

    End Sub

End Module
