' Stores GPS alarm events in a history database and builds supporting text and camera lookups for
' event handling. hist_dat_gps unpacks a 15-slot event array, converts its date and time, makes
' sure the hst_gps schema and its historia table exist, and inserts one row. While it checks the
' schema it retries through the shared base_ver connection. mensaje_bosch turns panel detail
' fields into a " - "-prefixed suffix. verifica_camera_ip_m7 copies a matching camaraip row into
' pop_up_cam and returns that pop-up's id. sql_texto_m7 escapes every free-text value these
' queries embed.
Partial Module Module2_7

    ''' <summary>
    ''' Turns a dd/MM/yyyy string into yyyy-MM-dd using the invariant culture. ParseExact throws
    ''' FormatException on any other layout, so callers must catch it.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m7 As String) As String
        Return DateTime.ParseExact(fecha_m7, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal. Nothing and DBNull become an empty string.
    ''' Backslashes are doubled first, then quotes, so O'Ha\ra becomes O''Ha\\ra.
    ''' </summary>
    Private Function sql_texto_m7(ByVal valor_m7 As Object) As String
        If valor_m7 Is Nothing OrElse IsDBNull(valor_m7) Then
            Return ""
        End If
        Return Replace(Replace(CStr(valor_m7), "\", "\\"), "'", "''")
    End Function

    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m7 As Object()) As Boolean
        Dim cuenta_mst_m7 As Object = array_hist_dat_gps_m7(0)
        Dim num_part_m7 As Object = array_hist_dat_gps_m7(1)
        Dim nombre_m7 As Object = array_hist_dat_gps_m7(2)
        Dim particion_m7 As Object = array_hist_dat_gps_m7(3)
        Dim hora_m7 As Object = array_hist_dat_gps_m7(4)
        Dim fecha_m7 As Object = array_hist_dat_gps_m7(5)
        Dim llt_m7 As Object = array_hist_dat_gps_m7(6)
        Dim lng_m7 As Object = array_hist_dat_gps_m7(7)
        Dim codigo_m7 As Object = array_hist_dat_gps_m7(8)
        Dim tipo_m7 As Object = array_hist_dat_gps_m7(9)
        Dim descrip_m7 As Object = array_hist_dat_gps_m7(10)
        Dim prioridad_m7 As Object = array_hist_dat_gps_m7(11)
        Dim receptor_m7 As Object = array_hist_dat_gps_m7(12)
        Dim linea_m7 As Object = array_hist_dat_gps_m7(13)
        Dim id_disp_m7 As Object = array_hist_dat_gps_m7(14)
        Dim fecha_d_m7 As String
        Dim hora_ms_m7 As String
        Dim dbs_hist As New ADODB.Connection
        Try
            fecha_d_m7 = fecha_format(fecha_m7)
            ' DateTime.Parse uses the current culture, and the result is reformatted to 24-hour
            ' time, so 2:05:09 PM becomes 14:05:09. A bad date or time jumps to the outer Catch.
            hora_ms_m7 = Format(DateTime.Parse(hora_m7), "HH:mm:ss")

            ' Receives the original account value. The next line replaces it, so the insert and
            ' the later log lines use the val_cuenta_id result instead.
            hist_cuenta(fecha_d_m7, hora_ms_m7, cuenta_mst_m7, nombre_m7, particion_m7, num_part_m7, codigo_m7, tipo_m7, descrip_m7) 'Funcion para crear subbases y subtablas
            cuenta_mst_m7 = val_cuenta_id(cuenta_mst_m7)
            Dim bd_hist As String = "hst_gps" 'base
            ' Repeats until the schema query and the connection step finish without an exception.
            ' After each failure it rebuilds base_ver through base_datver and tries again, so
            ' there is no retry limit.
            While (1)
                Dim rs_hist As New ADODB.Recordset

                Try
                    rs_hist.Open("select schema_name from schemata WHERE schema_name = '" & bd_hist & "'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
                    If rs_hist.EOF Then

                        ' dbs_hist is opened only if the schema already exists or crear_basdat
                        ' reports it created. If creation returns False, the loop still exits, and
                        ' the statements below land in their own Catch blocks.
                        If crear_basdat(base_ver, bd_hist) Then
                            Call carga_db(dbs_hist, bd_hist)
                        End If
                    Else
                        Call carga_db(dbs_hist, bd_hist)
                    End If
                    rs_hist.Close()
                    rs_hist = Nothing
                    Exit While
                Catch ex As Exception
                    Err.Clear()
                    If rs_hist IsNot Nothing Then
                        If rs_hist.State > 0 Then
                            rs_hist.Close()
                        Else
                            rs_hist = Nothing
                        End If
                    End If
                    ' Drops the shared base_ver connection so that base_datver can reconnect
                    ' before the next pass.
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    Call base_datver()
                End Try
            End While

            Try

                ' Runs on every call and is a no-op when historia already exists. A failure is
                ' only logged, and the insert is still attempted.
                dbs_hist.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m7 & " - " & nombre_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descrip_m7)
            End Try


            ' Adds receptor, linea and id_disp to historia tables that lack them. When a column
            ' already exists, the error is swallowed by the empty Catch, so these three statements
            ' may run in any order.
            Try
                dbs_hist.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try

            Try
                dbs_hist.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception

            End Try

            Try
                dbs_hist.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try


            Try

                ' The fecha and hora columns take the module-level fecha_mon and hora_mon. The
                ' event's own converted date and time go to fecha_d and hora_d. Every text value
                ' is escaped with sql_texto_m7, except the formatted date and time and the fixed
                ' operator text.
                dbs_hist.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & sql_texto_m7(cuenta_mst_m7) & "','" & fecha_mon & "','" & sql_texto_m7(prioridad_m7) & "','" & hora_mon & "','" & sql_texto_m7(nombre_m7) & "','" & sql_texto_m7(particion_m7) & "','" & sql_texto_m7(tipo_m7) & "','" & sql_texto_m7(codigo_m7) & "','" & sql_texto_m7(descrip_m7) & "','" & sql_texto_m7(num_part_m7) & "','" & hora_ms_m7 & "','" & fecha_d_m7 & "','" & "Registro Automático del Sistema" & "','" & sql_texto_m7(receptor_m7) & "','" & sql_texto_m7(linea_m7) & "','" & sql_texto_m7(llt_m7) & "','" & sql_texto_m7(lng_m7) & "','" & sql_texto_m7(id_disp_m7) & "')", , ADODB.CommandTypeEnum.adCmdText)
                ' Assigning the function name sets the return value. If the insert throws, the
                ' function keeps its default of False.
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m7 & " - " & nombre_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descrip_m7)
            End Try

            ' The connection is closed on the normal path here, and again in the outer Catch. Both
            ' paths release it after a late failure.
            If dbs_hist IsNot Nothing Then
                If dbs_hist.State > 0 Then
                    dbs_hist.Close()
                End If
                dbs_hist = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If dbs_hist IsNot Nothing Then
                If dbs_hist.State > 0 Then
                    dbs_hist.Close()
                End If
                dbs_hist = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.7 - hist_dat_gps" & cuenta_mst_m7 & " - " & nombre_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descrip_m7)
        End Try
    End Function

    ''' <summary>
    ''' Only the first nonzero field in this order is described: user ID, RG, SDI, TIME, SKED,
    ''' LEVEL, PH, ICF, PT. Zero or negative values count as absent. With rg 3 and pi 12 the result
    ''' is " - RG:3 - SDI:12". The text starts with " - " so callers can append it. If an exception
    ''' occurs, it is logged and the text built so far is returned.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m7 As String, ByVal num_part_m7 As Integer, ByVal id_bosh_m7 As Integer, ByVal level_bosh_m7 As Integer, ByVal value_bosh_m7 As Integer, ByVal ph_bosch_m7 As Integer, ByVal cf_bosch_m7 As Integer, ByVal rg_bosch_m7 As Integer, ByVal pi_bosch_m7 As Integer, ByVal ai_bosch_m7 As Integer, ByVal ti_bosch_m7 As Integer, ByVal pa_bosch_m7 As Integer, ByVal pt_bosch_m7 As Integer) As String
        Dim descrip_m7 As String
        descrip_m7 = ""
        Dim rs_tecla_m7 As New ADODB.Recordset
        Try
            ' The user branch covers more than the user ID. It looks up usuarios by usr and adds "
            ' - ID: name - id" when a row is found. It always adds " - CRD: id", and then adds
            ' TIME and SKED when they are positive. With id 5, no user row and ti 3, the text is "
            ' - CRD: 5 - TIME:3".
            If id_bosh_m7 > 0 Then
                rs_tecla_m7.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m7 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_tecla_m7.EOF Then
                    descrip_m7 = descrip_m7 & " - ID: " & rs_tecla_m7.Fields("nombre").Value.ToString & " - " & id_bosh_m7
                End If
                rs_tecla_m7.Close()
                ' Setting the recordset to Nothing here keeps the Catch from trying to close it
                ' again.
                rs_tecla_m7 = Nothing
                descrip_m7 = descrip_m7 & " - CRD: " & id_bosh_m7
                If ti_bosch_m7 > 0 Then
                    descrip_m7 = descrip_m7 & " - TIME:" & ti_bosch_m7
                End If
                If ai_bosch_m7 > 0 Then
                    descrip_m7 = descrip_m7 & " - SKED:" & ai_bosch_m7
                End If
            ElseIf rg_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - RG:" & rg_bosch_m7
                If pi_bosch_m7 > 0 Then
                    descrip_m7 = descrip_m7 & " - SDI:" & pi_bosch_m7
                End If
            ElseIf pi_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - SDI:" & pi_bosch_m7
            ElseIf ti_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - TIME:" & ti_bosch_m7
            ElseIf ai_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - SKED:" & ai_bosch_m7
            ElseIf level_bosh_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - LEVEL:" & level_bosh_m7
                If value_bosh_m7 > 0 Then
                    descrip_m7 = descrip_m7 & " - VALUE:" & value_bosh_m7
                ElseIf pa_bosch_m7 > 0 Then
                    descrip_m7 = descrip_m7 & " - PATH:" & pa_bosch_m7
                End If
            ElseIf ph_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - PH:" & ph_bosch_m7
            ElseIf cf_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - ICF:" & cf_bosch_m7
            ElseIf pt_bosch_m7 > 0 Then
                descrip_m7 = descrip_m7 & " - PT:" & pt_bosch_m7
            End If
            Return descrip_m7
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - mensaje_bosch - " & cuenta_mst_m7)
            ' Closes the recordset only if it is still open, which means the exception happened
            ' after Open and before the explicit Close.
            If rs_tecla_m7 IsNot Nothing AndAlso rs_tecla_m7.State > 0 Then rs_tecla_m7.Close()
            Return descrip_m7
        End Try
    End Function

    ''' <summary>
    ''' Returns "0" when there is no matching camera, no pop-up row, or an error inside the Try.
    ''' Otherwise it returns the pop_up_cam id for the account and zone.
    ''' </summary>
    Private Function verifica_camera_ip_m7(ByVal cuenta_m7 As String, ByVal us_zn_m7 As String) As String
        Dim tmp_zone As Integer
        ' CInt runs before the Try, so a zone that cannot be converted raises the exception to the
        ' caller.
        tmp_zone = CInt(us_zn_m7)
        verifica_camera_ip_m7 = "0"
        Try
            Dim rs_camaraip As New ADODB.Recordset
            ' CAST(zona AS SIGNED) compares zones as numbers, so a stored "03" matches a zone of
            ' 3. Only the first matching camera row is used.
            rs_camaraip.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_texto_m7(cuenta_m7) & "' and CAST(zona AS SIGNED) = " & tmp_zone, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_camaraip.EOF Then

                Try
                    ' The pop-up row is copied only when vlc_player reads exactly "True" as text.
                    ' DBNull and any other value skip the insert.
                    If Not IsDBNull(rs_camaraip.Fields("vlc_player").Value) Then
                        If rs_camaraip.Fields("vlc_player").Value.ToString = "True" Then
                            ' The insert selects the camera values and keeps them only if no
                            ' pop_up_cam row matches all nine fields. Repeated events for the same
                            ' camera therefore add at most one identical pop-up row.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & sql_texto_m7(rs_camaraip.Fields("cuenta_mst").Value.ToString) & "','" & sql_texto_m7(rs_camaraip.Fields("direccion_IP").Value.ToString) & "','" & sql_texto_m7(rs_camaraip.Fields("chrome").Value.ToString) & "' as a,'" & sql_texto_m7(rs_camaraip.Fields("vlc_player").Value.ToString) & "' as b,'" & sql_texto_m7(rs_camaraip.Fields("usuario").Value.ToString) & "' as c,'" & sql_texto_m7(rs_camaraip.Fields("password").Value.ToString) & "' as d,'" & sql_texto_m7(rs_camaraip.Fields("grabador").Value.ToString) & "' as e,'" & sql_texto_m7(rs_camaraip.Fields("area").Value.ToString) & "','" & sql_texto_m7(rs_camaraip.Fields("tmp_zone").Value.ToString) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & sql_texto_m7(rs_camaraip.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & sql_texto_m7(rs_camaraip.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & sql_texto_m7(rs_camaraip.Fields("chrome").Value.ToString) & "' and vlc_player = '" & sql_texto_m7(rs_camaraip.Fields("vlc_player").Value.ToString) & "' and usuario = '" & sql_texto_m7(rs_camaraip.Fields("usuario").Value.ToString) & "' and password = '" & sql_texto_m7(rs_camaraip.Fields("password").Value.ToString) & "' and grabador = '" & sql_texto_m7(rs_camaraip.Fields("grabador").Value.ToString) & "' and area = '" & sql_texto_m7(rs_camaraip.Fields("area").Value.ToString) & "' and zona = '" & sql_texto_m7(rs_camaraip.Fields("tmp_zone").Value.ToString) & "') limit 1")
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m7  - insert into    - " & ex.Message)
                End Try

                Dim rs_pop_up_cam As New ADODB.Recordset
                Try
                    ' The lookup runs whether or not the insert happened, so a pop-up row created
                    ' earlier is still found and its id returned.
                    rs_pop_up_cam.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_texto_m7(cuenta_m7) & "' and CAST(zona AS SIGNED) = " & tmp_zone, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_pop_up_cam.EOF Then
                        Dim id_cam_m7 As String
                        id_cam_m7 = rs_pop_up_cam.Fields("id").Value.ToString
                        rs_pop_up_cam.Close()
                        rs_pop_up_cam = Nothing
                        rs_camaraip.Close()
                        rs_camaraip = Nothing
                        ' Both recordsets are closed before the early return, because the cleanup
                        ' at the end of the outer Try is skipped on this path.
                        Return id_cam_m7
                    End If
                    If rs_pop_up_cam IsNot Nothing Then
                        If rs_pop_up_cam.State > 0 Then
                            rs_pop_up_cam.Close()
                        End If
                        rs_pop_up_cam = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m7  - select pop_up_cam    - " & ex.Message)
                    If rs_pop_up_cam IsNot Nothing Then
                        If rs_pop_up_cam.State > 0 Then
                            rs_pop_up_cam.Close()
                        End If
                        rs_pop_up_cam = Nothing
                    End If
                End Try

            End If
            ' Reached when no camera row matched or no pop-up row was found. The function then
            ' returns the initial "0".
            rs_camaraip.Close()
            rs_camaraip = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m7  - consulta    - " & ex.Message)
        End Try
    End Function


End Module
