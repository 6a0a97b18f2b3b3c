' Records alarm-panel events into a per-account history table, formats extra panel fields into a
' message suffix, and queues IP-camera pop-ups for an account and zone. hist_dat_gps converts the
' event's date and time, calls hist_cuenta, then loops until the hst_gps schema exists and
' carga_db has been given its local connection. It then makes sure the historia table and its
' later columns exist before inserting the row. mensaje_bosch and verifica_camera_ip_m1 query
' through the shared dbs connection, while the schema lookup uses base_ver and is retried after
' base_datver runs.
Partial Module Module2_1
    ''' <summary>
    ''' Reorders a dd/MM/yyyy text into yyyy-MM-dd with the invariant culture, so the year moves
    ''' first and day and month swap places; any other layout makes ParseExact throw, which the
    ''' caller's outer Try catches.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m1 As String) As String
        Return DateTime.ParseExact(fecha_m1, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Expects at least 15 elements in the fixed order unpacked below; returns True only when the
    ''' insert into historia succeeds, and False on any failure, since the function value is never
    ''' set elsewhere.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m1() As Object) As Boolean
        Dim cuenta_mst_m1 As Object = array_hist_dat_gps_m1(0)
        Dim num_part_m1 As Object = array_hist_dat_gps_m1(1)
        Dim num_puerta_m1 As Object = array_hist_dat_gps_m1(2)
        Dim cod_trans_m1 As Object = array_hist_dat_gps_m1(3)
        Dim hora_mon_m1 As Object = array_hist_dat_gps_m1(4)
        Dim fecha_mon_m1 As Object = array_hist_dat_gps_m1(5)
        Dim part_m1 As Object = array_hist_dat_gps_m1(6)
        Dim part_name_m1 As Object = array_hist_dat_gps_m1(7)
        Dim tipo_m1 As Object = array_hist_dat_gps_m1(8)
        Dim cod_m1 As Object = array_hist_dat_gps_m1(9)
        Dim descrip_m1 As Object = array_hist_dat_gps_m1(10)
        Dim coment_m1 As Object = array_hist_dat_gps_m1(11)
        Dim prioridad_ml As Object = array_hist_dat_gps_m1(12)
        Dim latitud_m1 As Object = array_hist_dat_gps_m1(13)
        Dim longitud_m1 As Object = array_hist_dat_gps_m1(14)
        Dim fecha_d_m1 As String
        Dim hora_d_m1 As String
        Dim cn_local_m1 As New ADODB.Connection

        Try
            fecha_d_m1 = fecha_format(fecha_mon_m1)
            ' DateTime.Parse reads the time with the current culture and HH gives a 24-hour clock,
            ' so "2:05 PM" is stored as "14:05:00".
            hora_d_m1 = Format(DateTime.Parse(hora_mon_m1), "HH:mm:ss")

            ' hist_cuenta receives the account as it arrived, before val_cuenta_id replaces it on
            ' the next line, so the two writes may use different account values.
            hist_cuenta(fecha_d_m1, hora_d_m1, cuenta_mst_m1, num_puerta_m1, cod_trans_m1, num_part_m1, tipo_m1, cod_m1, descrip_m1)

            ' From here on the insert and every error log use the value val_cuenta_id returns.
            cuenta_mst_m1 = val_cuenta_id(cuenta_mst_m1)
            Dim usr_name_m1 As String = "hst_gps"
            Dim rs_m As ADODB.Recordset
            ' Loops with no attempt limit; the only exit is Exit While after a lookup that did not
            ' throw, so a lasting database failure keeps the loop running.
            While True
                rs_m = New ADODB.Recordset
                Try
                    rs_m.Open("select schema_name from schemata WHERE schema_name = '" & usr_name_m1 & "'", base_ver)
                    If rs_m.EOF Then
                        ' When the schema is missing it is created first; carga_db only runs if
                        ' crear_basdat reports success.
                        If crear_basdat(base_ver, usr_name_m1) Then
                            If carga_db(cn_local_m1, usr_name_m1) Then
                            End If
                        End If
                    Else
                        ' carga_db receives cn_local_m1, the connection used by every Execute
                        ' below.
                        carga_db(cn_local_m1, usr_name_m1)
                    End If
                    rs_m.Close()
                    rs_m = Nothing
                    Exit While

                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m Is Nothing Then
                        If rs_m.State > 0 Then
                            rs_m.Close()
                        Else
                            rs_m = Nothing
                        End If
                    End If
                    ' base_ver is closed, or dropped if it was not open, before base_datver runs
                    ' so that the next attempt looks up the schema with whatever base_datver
                    ' leaves in base_ver.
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
                ' A failure here is only logged; the ALTER and INSERT steps still run.
                cn_local_m1.Execute("CREATE TABLE if not exists historia (" &
                                    "fecha  VARCHAR(255)  NULL," &
                                    "hora  TIME  NULL," &
                                    "fecha_d  VARCHAR(255)   NULL," &
                                    "hora_d  TIME   NULL," &
                                    "nombre  VARCHAR(255)  NULL," &
                                    "particion  VARCHAR(255)  NULL," &
                                    "tipo  VARCHAR(255)  NULL," &
                                    "id serial," &
                                    "codigo  VARCHAR(255)  NULL," &
                                    "descripcion  VARCHAR(1000)  NULL," &
                                    "comentario  VARCHAR(1000)  NULL," &
                                    "num_part  VARCHAR(255)  NULL," &
                                    "cuenta_mst  VARCHAR(255)  NULL," &
                                    "prioridad  VARCHAR(255)  NULL," &
                                    "latitud  VARCHAR(255)  NULL," &
                                    "longitud  VARCHAR(255)  NULL," &
                                    "consola  VARCHAR(255)  NULL," &
                                    "receptor  VARCHAR(5)  NULL," &
                                    "linea  VARCHAR(5)  NULL," &
                                    "id_disp  VARCHAR(45)  NULL," &
                                    "opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m1 & " - " & num_puerta_m1 & " num_part: " & num_part_m1 & " codigo: " & tipo_m1 & " particion:" & cod_trans_m1 & " descrip: " & descrip_m1)
            End Try

            Try
                ' These three ALTERs add columns that a historia table created from an older
                ' definition may lack; when a column already exists the error is discarded, so
                ' they can run on every call.
                cn_local_m1.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                cn_local_m1.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                cn_local_m1.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try

            Try
                ' Turns DBNull into an empty string, doubles backslashes and doubles single
                ' quotes, so "it's" is written as 'it''s' inside the literal.
                Dim sql_txt As Func(Of Object, String) = Function(valor) Replace(Replace(If(IsDBNull(valor), "", CStr(valor)), "\", "\\"), "'", "''")
                ' hora_d_m1 and fecha_d_m1 skip sql_txt because they were built above from format
                ' strings that yield only digits, dashes and colons.
                cn_local_m1.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) " &
                                    "VALUES ('" & sql_txt(cuenta_mst_m1) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(coment_m1) & "','" & sql_txt(hora_mon) & "','" & sql_txt(num_puerta_m1) & "','" & sql_txt(cod_trans_m1) & "','" & sql_txt(cod_m1) & "','" & sql_txt(tipo_m1) & "','" & sql_txt(descrip_m1) & "','" & sql_txt(num_part_m1) & "','" & hora_d_m1 & "','" & fecha_d_m1 & "','" & "Registro Automático del Sistema" & "','" & sql_txt(prioridad_ml) & "','" & sql_txt(latitud_m1) & "','" & sql_txt(part_m1) & "','" & sql_txt(part_name_m1) & "','" & sql_txt(longitud_m1) & "')", , ADODB.CommandTypeEnum.adCmdText)

                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m1 & " - " & num_puerta_m1 & " num_part: " & num_part_m1 & " codigo: " & tipo_m1 & " particion:" & cod_trans_m1 & " descrip: " & descrip_m1)

            End Try
            ' The connection is closed on the normal path here and again in the outer Catch, so it
            ' is released whether the insert worked or not.
            If Not cn_local_m1 Is Nothing Then
                If cn_local_m1.State > 0 Then
                    cn_local_m1.Close()
                End If
                cn_local_m1 = Nothing
            End If

        Catch ex As Exception
            ' Reached mainly when the date or time conversion, hist_cuenta or val_cuenta_id
            ' throws; nothing is inserted and the function returns False.
            Err.Clear()
            If Not cn_local_m1 Is Nothing Then
                If cn_local_m1.State > 0 Then
                    cn_local_m1.Close()
                End If
                cn_local_m1 = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.1 - hist_dat_gps" & cuenta_mst_m1 & " - " & num_puerta_m1 & " num_part: " & num_part_m1 & " codigo: " & tipo_m1 & " particion:" & cod_trans_m1 & " descrip: " & descrip_m1)
        End Try
    End Function

    ''' <summary>
    ''' Builds a text suffix from whichever panel fields are positive; an empty string means none of
    ''' the checked fields applied.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m1 As String, ByVal num_part_m1 As Integer, ByVal id_bosh_m1 As Integer, ByVal level_bosh_m1 As Integer, ByVal value_bosh_m1 As Integer, ByVal ph_bosch_m1 As Integer, ByVal cf_bosch_m1 As Integer, ByVal rg_bosch_m1 As Integer, ByVal pi_bosch_m1 As Integer, ByVal ai_bosch_m1 As Integer, _
                          ByVal ti_bosch_m1 As Integer, ByVal pa_bosch_m1 As Integer, ByVal pt_bosch_m1 As Integer) As String
        Dim msn_add_m1 As String = ""
        Dim rs_id_m1 As ADODB.Recordset

        Try
            ' A positive id takes precedence over every other field; otherwise only the first
            ' positive field in the ElseIf chain is written, with its paired field when one
            ' exists, so id 0, rg 3, pi 7 gives " - RG:3 - SDI:7".
            If id_bosh_m1 > 0 Then
                rs_id_m1 = New ADODB.Recordset
                ' The user name is looked up in usuarios by usr; when no row matches, the ID part
                ' is left out but " - CRD:" with the number is still appended.
                rs_id_m1.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m1 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_id_m1.EOF Then
                    msn_add_m1 = msn_add_m1 & " - ID: " & rs_id_m1.Fields("nombre").Value.ToString & " - " & id_bosh_m1
                End If
                rs_id_m1.Close()
                rs_id_m1 = Nothing

                msn_add_m1 = msn_add_m1 & " - CRD: " & id_bosh_m1

                If ti_bosch_m1 > 0 Then
                    msn_add_m1 = msn_add_m1 & " - TIME:" & ti_bosch_m1
                End If
                If ai_bosch_m1 > 0 Then
                    msn_add_m1 = msn_add_m1 & " - SKED:" & ai_bosch_m1
                End If


            ElseIf rg_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - RG:" & rg_bosch_m1
                If pi_bosch_m1 > 0 Then
                    msn_add_m1 = msn_add_m1 & " - SDI:" & pi_bosch_m1
                End If
            ElseIf pi_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - SDI:" & pi_bosch_m1
            ElseIf ti_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - TIME:" & ti_bosch_m1
            ElseIf ai_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - SKED:" & ai_bosch_m1
            ElseIf level_bosh_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - LEVEL:" & level_bosh_m1
                ' VALUE is preferred over PATH; with level 2, value 4 and path 9 the result is " -
                ' LEVEL:2 - VALUE:4".
                If value_bosh_m1 > 0 Then
                    msn_add_m1 = msn_add_m1 & " - VALUE:" & value_bosh_m1
                ElseIf pa_bosch_m1 > 0 Then
                    msn_add_m1 = msn_add_m1 & " - PATH:" & pa_bosch_m1
                End If
            ElseIf ph_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - PH:" & ph_bosch_m1
            ElseIf cf_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - ICF:" & cf_bosch_m1
            ElseIf pt_bosch_m1 > 0 Then
                msn_add_m1 = msn_add_m1 & " - PT:" & pt_bosch_m1
            End If
            Return msn_add_m1
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - mensaje_bosch - " & cuenta_mst_m1)
            If Not rs_id_m1 Is Nothing Then
                If rs_id_m1.State > 0 Then
                    rs_id_m1.Close()
                End If
                rs_id_m1 = Nothing
            End If
            ' On an error the text built so far is returned, so callers get a partial suffix
            ' rather than an exception.
            Return msn_add_m1
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of a pop_up_cam row for the account and zone as text, or "0" when no camera
    ''' row matches or a query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m1(ByVal cuenta_m1 As String, ByVal us_zn_m1 As String) As String
        ' The zone text is converted to Integer outside the Try, so a non-numeric value throws to
        ' the caller.
        Dim zone_popup_m1 As Integer = us_zn_m1
        Dim rs_camaraip_m1 As ADODB.Recordset
        Dim sql_txt As Func(Of String, String) = Function(valor) Replace(Replace(valor, "\", "\\"), "'", "''")

        verifica_camera_ip_m1 = "0"

        Try
            rs_camaraip_m1 = New ADODB.Recordset
            ' CAST(zona AS SIGNED) compares the zone numerically, so a stored "05" matches zone 5;
            ' only the first matching camera row is used.
            rs_camaraip_m1.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and CAST(zona AS SIGNED) = " & zone_popup_m1, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_camaraip_m1.EOF Then
                Try
                    If Not IsDBNull(rs_camaraip_m1.Fields("vlc_player").Value) Then
                        If rs_camaraip_m1.Fields("vlc_player").Value.ToString = "True" Then
                            ' Adds a pop-up only when vlc_player reads "True"; the NOT EXISTS
                            ' check skips the insert when an identical row is already queued, so
                            ' repeated events for the same camera do not stack rows.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) " &
                                        "select * from (select '" & sql_txt(rs_camaraip_m1.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rs_camaraip_m1.Fields("direccion_IP").Value.ToString) & "','" & sql_txt(rs_camaraip_m1.Fields("chrome").Value.ToString) & "' as a,'" & sql_txt(rs_camaraip_m1.Fields("vlc_player").Value.ToString) & "' as b,'" & sql_txt(rs_camaraip_m1.Fields("usuario").Value.ToString) & "' as c,'" & sql_txt(rs_camaraip_m1.Fields("password").Value.ToString) & "' as d,'" & sql_txt(rs_camaraip_m1.Fields("grabador").Value.ToString) & "' as e,'" & sql_txt(rs_camaraip_m1.Fields("area").Value.ToString) & "','" & sql_txt(rs_camaraip_m1.Fields("tmp_zone").Value.ToString) & "' as f) as tmp " &
                                        "where not exists (select * from pop_up_cam where cuenta_mst = '" & sql_txt(rs_camaraip_m1.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & sql_txt(rs_camaraip_m1.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & sql_txt(rs_camaraip_m1.Fields("chrome").Value.ToString) & "' and vlc_player = '" & sql_txt(rs_camaraip_m1.Fields("vlc_player").Value.ToString) & "' and usuario = '" & sql_txt(rs_camaraip_m1.Fields("usuario").Value.ToString) & "' and password = '" & sql_txt(rs_camaraip_m1.Fields("password").Value.ToString) & "' and grabador = '" & sql_txt(rs_camaraip_m1.Fields("grabador").Value.ToString) & "' and area = '" & sql_txt(rs_camaraip_m1.Fields("area").Value.ToString) & "' and zona = '" & sql_txt(rs_camaraip_m1.Fields("tmp_zone").Value.ToString) & "') limit 1")
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m1  - insert into    - " & ex.Message)
                End Try


                Dim rs_pop_up_m1 As New ADODB.Recordset

                Try
                    ' Runs whether or not an insert happened, so a pop-up row queued earlier for
                    ' this account and zone is still returned.
                    rs_pop_up_m1.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_txt(cuenta_m1) & "' and CAST(zona AS SIGNED) = " & zone_popup_m1, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_pop_up_m1.EOF Then
                        Dim id_cam_pop_up_cam_m1 As String = rs_pop_up_m1.Fields("id").Value.ToString
                        rs_pop_up_m1.Close()
                        rs_pop_up_m1 = Nothing
                        rs_camaraip_m1.Close()
                        rs_camaraip_m1 = Nothing
                        ' Both recordsets are closed before the early return, since the cleanup at
                        ' the end of the method is skipped.
                        Return id_cam_pop_up_cam_m1

                    End If
                    If Not rs_pop_up_m1 Is Nothing Then
                        If rs_pop_up_m1.State > 0 Then
                            rs_pop_up_m1.Close()
                        End If
                        rs_pop_up_m1 = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m1  - select popupcam   - " & ex.Message)
                    If Not rs_pop_up_m1 Is Nothing Then
                        If rs_pop_up_m1.State > 0 Then
                            rs_pop_up_m1.Close()
                        End If
                        rs_pop_up_m1 = Nothing
                    End If
                End Try

            End If
            ' Reached when no pop-up row was found or its lookup failed; the function value stays
            ' "0".
            rs_camaraip_m1.Close()
            rs_camaraip_m1 = Nothing

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m1  - consulta    - " & ex.Message)
        End Try
    End Function

End Module
