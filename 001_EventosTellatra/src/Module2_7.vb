Imports System.Globalization

Partial Module Module2_7
    ''' <summary>
    ''' Reorders a day-first date string into year-month-day text for storage. ParseExact with the
    ''' invariant culture demands exactly a two-digit day, a two-digit month and a four-digit year
    ''' separated by slashes. A single-digit day or a missing part throws FormatException to the
    ''' caller instead of being guessed.
    ''' </summary>
    Private Function fecha_format(fecha_m7 As String) As String
        Return DateTime.ParseExact(fecha_m7, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal: each backslash is doubled first, then
    ''' each single quote, so it's becomes it''s and a\b becomes a\\b. Convert.ToString turns
    ''' Nothing and DBNull into an empty string, so missing fields are stored as '' rather than
    ''' NULL. The quote replacement adds no backslashes, so neither step undoes the other.
    ''' </summary>
    Private Function sql_texto_m7(valor As Object) As String
        Return Convert.ToString(valor).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Writes one GPS alarm event into the historia table of the hst_gps schema. The array must
    ''' hold at least fifteen positional fields. The unpacking below runs before the Try, so a
    ''' short array throws to the caller. Every later failure, an unparsable date or time
    ''' included, is logged and swallowed.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m7() As Object) As Boolean
        Dim cuenta_mst_1 = array_hist_dat_gps_m7(0)
        Dim num_part = array_hist_dat_gps_m7(1)
        Dim descp = array_hist_dat_gps_m7(2)
        Dim part = array_hist_dat_gps_m7(3)
        Dim hora_d = array_hist_dat_gps_m7(4)
        Dim fecha_d = array_hist_dat_gps_m7(5)
        Dim tip_zp_1 = array_hist_dat_gps_m7(6)
        Dim prio = array_hist_dat_gps_m7(7)
        Dim cod = array_hist_dat_gps_m7(8)
        Dim Nomzn = array_hist_dat_gps_m7(9)
        Dim bus = array_hist_dat_gps_m7(10)
        Dim act = array_hist_dat_gps_m7(11)
        Dim c_n = array_hist_dat_gps_m7(12)
        Dim c_r = array_hist_dat_gps_m7(13)
        Dim lat = array_hist_dat_gps_m7(14)

        Dim fecha_tmp As String
        Dim time1 As DateTime
        Dim time2 As DateTime

        Dim hora_tmp As String

        Dim new_connection_bd As New ADODB.Connection
        Try
            ' fecha_tmp and hora_tmp fill the fecha_d and hora_d columns, which hold the event's own
            ' date and time; fecha_mon and hora_mon fill fecha and hora.
            fecha_tmp = fecha_format(fecha_d)
            ' DateTime.Parse uses the current culture, so a value such as 3:07 PM becomes 15:07:00
            ' once it is formatted below as a 24-hour time.
            time1 = DateTime.Parse(hora_d)
            time2 = time1
            hora_tmp = Format(time2, "HH:mm:ss")
            ' hist_cuenta receives the account as it arrived. Only after this call is cuenta_mst_1
            ' replaced by val_cuenta_id's result, which the insert and the error logs then use.
            hist_cuenta(fecha_tmp,
                        hora_tmp,
                        cuenta_mst_1,
                        descp,
                        part,
                        num_part,
                        cod,
                        Nomzn,
                        bus)
            cuenta_mst_1 = val_cuenta_id(cuenta_mst_1)
            Dim db_name_cta As String = "hst_gps"
            Dim rs_chk_bd As ADODB.Recordset
            ' Loops until the schema check and the loading of new_connection_bd finish without
            ' throwing. Exit While is the only way out, so a base_ver connection that keeps
            ' failing keeps this loop retrying.
            While True
                rs_chk_bd = New ADODB.Recordset
                Try
                    ' Looks up the hst_gps schema by name in schemata through base_ver; an empty
                    ' result means the schema is absent.
                    rs_chk_bd.Open("select schema_name from schemata WHERE schema_name = '" &
                                    db_name_cta & "'",
                                   base_ver)
                    If rs_chk_bd.EOF Then
                        ' When the schema is missing it is created first, and carga_db runs only
                        ' if crear_basdat reports success. Otherwise new_connection_bd stays
                        ' unopened, so the statements below throw and are logged.
                        If crear_basdat(base_ver, db_name_cta) Then
                            If carga_db(new_connection_bd, db_name_cta) Then

                            End If
                        End If
                    Else
                        ' When the schema already exists, only carga_db runs. Its result is not
                        ' checked here, so a failed load shows up as the logged table and insert
                        ' errors below.
                        Call carga_db(new_connection_bd, db_name_cta)
                    End If
                    rs_chk_bd.Close()
                    rs_chk_bd = Nothing
                    Exit While
                Catch ex As Exception
                    ' On any error the recordset and base_ver are closed and base_datver is called
                    ' before the loop tries the check again.
                    Err.Clear()
                    If Not rs_chk_bd Is Nothing Then
                        If rs_chk_bd.State > 0 Then
                            rs_chk_bd.Close()
                        Else
                            rs_chk_bd = Nothing
                        End If
                    End If
                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    base_datver()
                End Try
            End While

            Try
                ' Creates historia only when it is absent. id is a serial column, so the insert
                ' below supplies no id.
                new_connection_bd.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                ' The log text carries the account, description, partition and codes so the
                ' failing event can be traced. Execution continues to the ALTER statements.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_1 & " - " & descp & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & bus)
            End Try
            Try
                ' Each ALTER adds a column that older copies of historia lack. Where the column
                ' already exists the statement throws, and the empty Catch lets that pass so the
                ' insert still runs. The three statements are kept separate so one existing column
                ' does not stop the others from being added.
                new_connection_bd.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                new_connection_bd.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                new_connection_bd.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try
            Try
                ' Values are matched to the column list strictly by position: act goes to
                ' prioridad, c_n to receptor, c_r to linea, tip_zp_1 to latitud, prio to longitud
                ' and lat to id_disp. The opr column always gets the fixed automatic-record text.
                ' Every value taken from the array passes through sql_texto_m7, while fecha_mon,
                ' hora_mon and the two converted values are inserted as they stand.
                new_connection_bd.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" &
                                      sql_texto_m7(cuenta_mst_1) & "','" &
                                      fecha_mon & "','" &
                                      sql_texto_m7(act) & "','" &
                                       hora_mon & "','" &
                                       sql_texto_m7(descp) & "','" &
                                       sql_texto_m7(part) & "','" &
                                       sql_texto_m7(Nomzn) & "','" &
                                       sql_texto_m7(cod) & "','" &
                                       sql_texto_m7(bus) & "','" &
                                       sql_texto_m7(num_part) & "','" &
                                       hora_tmp & "','" &
                                       fecha_tmp & "','" &
                                       "Registro Automático del Sistema" & "','" &
                                       sql_texto_m7(c_n) & "','" &
                                       sql_texto_m7(c_r) & "','" &
                                       sql_texto_m7(tip_zp_1) & "','" &
                                       sql_texto_m7(prio) & "','" &
                                       sql_texto_m7(lat) & "')", , ADODB.CommandTypeEnum.adCmdText)

                hist_dat_gps = True
            Catch noact As Exception
                Err.Clear()
                errors_log(noact.Message, "Servicio Eventos - Module2.7 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_1 & " - " & descp & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & bus)
            End Try
            ' Closes the connection on the normal path. The outer Catch repeats this for
            ' exceptions raised outside the inner handlers, such as in hist_cuenta or
            ' val_cuenta_id.
            If Not new_connection_bd Is Nothing Then
                If new_connection_bd.State > 0 Then
                    new_connection_bd.Close()
                End If
                new_connection_bd = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If Not new_connection_bd Is Nothing Then
                If new_connection_bd.State > 0 Then
                    new_connection_bd.Close()
                End If
                new_connection_bd = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.7 - hist_dat_gps" & cuenta_mst_1 & " - " & descp & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & bus)
        End Try

    End Function
    ''' <summary>
    ''' Builds the detail suffix for an alarm-panel event from numeric fields, each piece starting
    ''' with " - ". A positive id_bosh_m7 selects the user branch. Otherwise the fields are tried in
    ''' a fixed priority, and only the first positive one is shown, except that RG can carry SDI and
    ''' LEVEL can carry VALUE or else PATH. Zero or negative values count as absent. On a database
    ''' error the assignment of the result is skipped.
    ''' </summary>
    Private Function mensaje_bosch(cuenta_mst_m7 As String,
                                   num_part_m7 As Integer,
                                   id_bosh_m7 As Integer,
                                   level_bosh_m7 As Integer,
                                   value_bosh_m7 As Integer,
                                   ph_bosch_m7 As Integer,
                                   cf_bosch_m7 As Integer,
                                   rg_bosch_m7 As Integer,
                                   pi_bosch_m7 As Integer,
                                   ai_bosch_m7 As Integer,
                                   ti_bosch_m7 As Integer,
                                   pa_bosch_m7 As Integer,
                                   pt_bosch_m7 As Integer) As String
        Dim msg_evt = ""
        Dim rs_id_bob = New ADODB.Recordset
        Try
            ' Looks up the user's nombre in usuarios by usr. When the user is found, the ID piece
            ' shows both name and number, and CRD is appended either way, followed by TIME and
            ' SKED when they are positive. For id 12, ti 5 and no matching user the text is " -
            ' CRD: 12 - TIME:5".
            If id_bosh_m7 > 0 Then
                ' The query only reads.
                rs_id_bob.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m7 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_id_bob.EOF Then
                    msg_evt = msg_evt & " - ID: " & rs_id_bob.Fields("nombre").Value.ToString & " - " & id_bosh_m7
                End If
                rs_id_bob.Close()
                rs_id_bob = Nothing
                msg_evt = msg_evt & " - CRD: " & id_bosh_m7
                If ti_bosch_m7 > 0 Then
                    msg_evt = msg_evt & " - TIME:" & ti_bosch_m7
                End If
                If ai_bosch_m7 > 0 Then
                    msg_evt = msg_evt & " - SKED:" & ai_bosch_m7
                End If
            Else
                ' Without an id, RG wins and may add SDI. Otherwise the first positive value of
                ' SDI, TIME, SKED, LEVEL, PH, ICF and PT, in that order, is used.
                If rg_bosch_m7 > 0 Then
                    msg_evt = msg_evt & " - RG:" & rg_bosch_m7
                    If pi_bosch_m7 > 0 Then
                        msg_evt = msg_evt & " - SDI:" & pi_bosch_m7
                    End If
                Else

                    If pi_bosch_m7 > 0 Then
                        msg_evt = msg_evt & " - SDI:" & pi_bosch_m7
                    Else
                        If ti_bosch_m7 > 0 Then
                            msg_evt = msg_evt & " - TIME:" & ti_bosch_m7
                        Else
                            If ai_bosch_m7 > 0 Then
                                msg_evt = msg_evt & " - SKED:" & ai_bosch_m7
                            Else
                                ' With level 3, value 0 and pa 2 the text is " - LEVEL:3 -
                                ' PATH:2". With value 7 instead, PATH is dropped and the text is "
                                ' - LEVEL:3 - VALUE:7".
                                If level_bosh_m7 > 0 Then
                                    msg_evt = msg_evt & " - LEVEL:" & level_bosh_m7
                                    If value_bosh_m7 > 0 Then
                                        msg_evt = msg_evt & " - VALUE:" & value_bosh_m7
                                    Else
                                        If pa_bosch_m7 > 0 Then
                                            msg_evt = msg_evt & " - PATH:" & pa_bosch_m7
                                        End If
                                    End If
                                Else
                                    If ph_bosch_m7 > 0 Then
                                        msg_evt = msg_evt & " - PH:" & ph_bosch_m7
                                    Else
                                        If cf_bosch_m7 > 0 Then
                                            msg_evt = msg_evt & " - ICF:" & cf_bosch_m7
                                        Else
                                            If pt_bosch_m7 > 0 Then
                                                msg_evt = msg_evt & " - PT:" & pt_bosch_m7
                                            End If

                                        End If

                                    End If
                                End If

                            End If

                        End If

                    End If

                End If
            End If

            mensaje_bosch = msg_evt
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - mensaje_bosch - " & cuenta_mst_m7)
            If rs_id_bob IsNot Nothing AndAlso rs_id_bob.State > 0 Then rs_id_bob.Close()
            Return msg_evt
        End Try
    End Function

    ''' <summary>
    ''' Finds the IP camera registered for an account's zone, queues it in pop_up_cam when it is
    ''' marked for the VLC player, and returns the pop_up_cam id as text. "0" is returned when no
    ''' camera matches, when no pop-up row exists, or when the camera query fails. CInt runs before
    ''' the Try, so zone text that is not numeric throws to the caller.
    ''' </summary>
    Private Function verifica_camera_ip_m7(cuenta_m7 As String, us_zn_m7 As String) As String
        '-------------------------------------------------------------------------------------
        'Función Original: M2_7
        '------------------------------------------------------------------------------
        'Proyecto: Servidor de Eventos
        Dim zona = CInt(us_zn_m7)
        Dim cam_id As String = "0"
        Try
            Dim rs_me_cm As ADODB.Recordset
            rs_me_cm = New ADODB.Recordset
            ' Zones are compared as integers through CAST(zona AS SIGNED), so a stored zone of 05
            ' matches 5. Only the first matching camera row is used.
            rs_me_cm.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_texto_m7(cuenta_m7) & "' and CAST(zona AS SIGNED) = " & zona, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_me_cm.EOF Then


                Try
                    If Not IsDBNull(rs_me_cm.Fields("vlc_player").Value) Then
                        ' Only a vlc_player value whose text is exactly True queues a pop-up. Any
                        ' other value skips the insert but still reaches the id lookup below.
                        If rs_me_cm.Fields("vlc_player").Value.ToString = "True" Then
                            ' Selects the camera's values from a derived table and inserts them
                            ' only when no pop_up_cam row already holds the same nine values, so
                            ' repeated alarms for one zone do not queue duplicate pop-ups. The
                            ' zone is stored as the cast number, matching the integer comparison
                            ' used in the lookup.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & sql_texto_m7(rs_me_cm.Fields("cuenta_mst").Value.ToString) & "','" &
                                        sql_texto_m7(rs_me_cm.Fields("direccion_IP").Value.ToString) & "','" &
                                        sql_texto_m7(rs_me_cm.Fields("chrome").Value.ToString) & "' as a,'" &
                                        sql_texto_m7(rs_me_cm.Fields("vlc_player").Value.ToString) & "' as b,'" &
                                        sql_texto_m7(rs_me_cm.Fields("usuario").Value.ToString) & "' as c,'" &
                                        sql_texto_m7(rs_me_cm.Fields("password").Value.ToString) & "' as d,'" &
                                        sql_texto_m7(rs_me_cm.Fields("grabador").Value.ToString) & "' as e,'" &
                                        sql_texto_m7(rs_me_cm.Fields("area").Value.ToString) & "','" &
                                        sql_texto_m7(rs_me_cm.Fields("tmp_zone").Value.ToString) & "' as f" &
                                        ") as tmp where not exists (" &
                                        "select * from pop_up_cam where cuenta_mst = '" & sql_texto_m7(rs_me_cm.Fields("cuenta_mst").Value.ToString) &
                                        "' and direccion_ip = '" & sql_texto_m7(rs_me_cm.Fields("direccion_IP").Value.ToString) &
                                        "' and chrome = '" & sql_texto_m7(rs_me_cm.Fields("chrome").Value.ToString) &
                                        "' and vlc_player = '" & sql_texto_m7(rs_me_cm.Fields("vlc_player").Value.ToString) &
                                        "' and usuario = '" & sql_texto_m7(rs_me_cm.Fields("usuario").Value.ToString) &
                                        "' and password = '" & sql_texto_m7(rs_me_cm.Fields("password").Value.ToString) &
                                        "' and grabador = '" & sql_texto_m7(rs_me_cm.Fields("grabador").Value.ToString) &
                                        "' and area = '" & sql_texto_m7(rs_me_cm.Fields("area").Value.ToString) &
                                        "' and zona = '" & sql_texto_m7(rs_me_cm.Fields("tmp_zone").Value.ToString) &
                                        "') limit 1")
                        End If
                    End If

                Catch ex As Exception
                    Err.Clear()
                    ' An insert failure goes to the event log and does not stop the id lookup.
                    eventlog_control.WriteEntry("verifica camera ip m7  - insert into    - " & ex.Message)
                End Try

                Dim rs_cam_ip As New ADODB.Recordset
                Try
                    ' Runs whether or not a row was inserted just now, so an earlier pop-up for
                    ' this account and zone also yields its id. The first matching row's id is
                    ' returned directly.
                    rs_cam_ip.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_texto_m7(cuenta_m7) &
                                   "' and CAST(zona AS SIGNED) = " & zona, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_cam_ip.EOF Then
                        cam_id = rs_cam_ip.Fields("id").Value.ToString
                        rs_cam_ip.Close()
                        rs_cam_ip = Nothing
                        rs_me_cm.Close()
                        rs_me_cm = Nothing
                        Return cam_id
                    Else
                        If Not rs_cam_ip Is Nothing Then
                            If rs_cam_ip.State > 0 Then
                                rs_cam_ip.Close()
                            End If
                            rs_cam_ip = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m7  - select pop_up_cam    - " & ex.Message)
                    If Not rs_cam_ip Is Nothing Then
                        If rs_cam_ip.State > 0 Then
                            rs_cam_ip.Close()
                        End If
                        rs_cam_ip = Nothing
                    End If
                End Try

            End If
            rs_me_cm.Close()
            rs_me_cm = Nothing
        Catch ex As Exception
            Err.Clear()
            ' Any failure in the camera query leaves cam_id at "0", which the caller receives.
            eventlog_control.WriteEntry("verifica camera ip m7  - consulta    - " & ex.Message)
        End Try
        Return cam_id
    End Function
End Module
