Partial Module Module2_3

    Private Function fecha_format(ByVal fecha_m3 As String) As String

        ' Expects the text strictly as dd/MM/yyyy and rewrites it year first as yyyy-MM-dd,
        ' reading and writing with the invariant culture so the server's regional settings do not
        ' change the result; any other layout makes ParseExact throw FormatException.
        Return DateTime.ParseExact(fecha_m3, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Takes one event as a 15-slot array: 0 account, 1 num_part, 2 code, 3 partition, 4 time, 5
    ''' date, 6 console, 7 name, 8 type, 9 priority, 10 description, 11 area, 12 comment, 13 opr, 14
    ''' device id. It makes sure the hst_gps schema and its historia table exist, then inserts one
    ''' row.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m3() As Object) As Boolean

        Dim cuenta_hist_gps As Object = array_hist_dat_gps_m3(0)
        Dim num_part_hist_gps As Object = array_hist_dat_gps_m3(1)
        Dim codigo_hist_gps As Object = array_hist_dat_gps_m3(2)
        Dim particion_hist_gps As Object = array_hist_dat_gps_m3(3)
        Dim hora_d_hist_gps As Object = array_hist_dat_gps_m3(4)
        Dim fecha_d_hist_gps As Object = array_hist_dat_gps_m3(5)
        Dim consola_hist_gps As Object = array_hist_dat_gps_m3(6)
        Dim nombre_hist_gps As Object = array_hist_dat_gps_m3(7)
        Dim tipo_hist_gps As Object = array_hist_dat_gps_m3(8)
        Dim prioridad_hist_gps As Object = array_hist_dat_gps_m3(9)
        Dim descrip_hist_gps As Object = array_hist_dat_gps_m3(10)
        Dim area_hist_gps As Object = array_hist_dat_gps_m3(11)
        Dim comentario_hist_gps As Object = array_hist_dat_gps_m3(12)
        Dim opr_hist_gps As Object = array_hist_dat_gps_m3(13)
        Dim hist_id_master_gps As Object = array_hist_dat_gps_m3(14)

        Dim fecha_hist_dat_gps As String
        Dim hora_hist_dat_gps As String

        Dim db_hist_dat_gps As New ADODB.Connection

        Try
            fecha_hist_dat_gps = fecha_format(fecha_d_hist_gps)
            ' Date.Parse reads with the current culture; the output is always 24-hour HH:mm:ss.
            hora_hist_dat_gps = Format(Date.Parse(hora_d_hist_gps), "HH:mm:ss")

            ' hist_cuenta gets the account as it arrived; only after that is the account replaced
            ' by val_cuenta_id's result, which every later step and the insert use.
            hist_cuenta(fecha_hist_dat_gps, hora_hist_dat_gps, cuenta_hist_gps, codigo_hist_gps, particion_hist_gps, num_part_hist_gps, tipo_hist_gps, prioridad_hist_gps, descrip_hist_gps)
            cuenta_hist_gps = val_cuenta_id(cuenta_hist_gps)

            Dim esquema_hist_dat_gps As String = "hst_gps"

            Dim verifica_esquema_hist_dat_gps As ADODB.Recordset

            ' There is no retry limit: the loop ends only through Exit While, once the schema
            ' query and the create or load steps finish without an exception.
            While (True)

                verifica_esquema_hist_dat_gps = New ADODB.Recordset

                Try

                    ' Only checks whether a schema named hst_gps exists, through the shared
                    ' base_ver connection; an empty result (EOF) means it must be created first.
                    verifica_esquema_hist_dat_gps.Open("select schema_name from schemata WHERE schema_name = '" & esquema_hist_dat_gps & "'", base_ver)

                    If verifica_esquema_hist_dat_gps.EOF = True Then

                        ' carga_db is called with db_hist_dat_gps only after crear_basdat reports
                        ' success; the statements below run on that connection.
                        If crear_basdat(base_ver, esquema_hist_dat_gps) = True Then

                            If carga_db(db_hist_dat_gps, esquema_hist_dat_gps) = True Then

                            End If

                        End If

                    Else

                        carga_db(db_hist_dat_gps, esquema_hist_dat_gps)

                    End If

                    verifica_esquema_hist_dat_gps.Close()
                    verifica_esquema_hist_dat_gps = Nothing
                    Exit While

                Catch ex As Exception

                    ' On failure the recordset and base_ver are closed if open (State > 0, where 0
                    ' is the ADODB closed state), or dropped if already closed, and base_datver is
                    ' called before the next pass tries the query again.
                    Err.Clear()
                    If verifica_esquema_hist_dat_gps IsNot Nothing Then
                        If verifica_esquema_hist_dat_gps.State > 0 Then
                            verifica_esquema_hist_dat_gps.Close()
                        Else
                            verifica_esquema_hist_dat_gps = Nothing
                        End If
                    End If

                    If base_ver IsNot Nothing Then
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

                ' Creating the table is idempotent through IF NOT EXISTS; an error is logged with
                ' the event's key fields, but the method goes on to the column changes and the
                ' insert.
                db_hist_dat_gps.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")

            Catch ex As Exception

                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_gps - Crear tabla -  " & cuenta_hist_gps & " - " & codigo_hist_gps & " num_part: " & num_part_hist_gps & " codigo: " & tipo_hist_gps & " particion:" & particion_hist_gps & " descrip: " & descrip_hist_gps)

            End Try

            Try

                ' Adds columns that a historia table created without them would lack; on a table
                ' that already has the column the statement fails and the empty Catch discards it,
                ' so each of the three runs in its own Try.
                db_hist_dat_gps.Execute("alter table historia  add receptor VARCHAR(5) NULL")

            Catch ex As Exception

            End Try

            Try

                db_hist_dat_gps.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex As Exception

            End Try

            Try

                db_hist_dat_gps.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex As Exception

            End Try

            Try

                ' Values are bound by position to the ? marks, so each argument's place in the
                ' list, not its variable name, decides the column it fills; fecha_mon and hora_mon
                ' come from outside the event array, and the text "Registro Automático del
                ' Sistema" is a fixed value.
                comando_parametros_sql(db_hist_dat_gps, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_hist_gps, fecha_mon, area_hist_gps, hora_mon, codigo_hist_gps, particion_hist_gps, prioridad_hist_gps, tipo_hist_gps, descrip_hist_gps, num_part_hist_gps, hora_hist_dat_gps, fecha_hist_dat_gps, "Registro Automático del Sistema", comentario_hist_gps, opr_hist_gps, consola_hist_gps, nombre_hist_gps, hist_id_master_gps).Execute()

                hist_dat_gps = True
            Catch ex As Exception

                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_gps - Salvar Registro -  " & cuenta_hist_gps & " - " & codigo_hist_gps & " num_part: " & num_part_hist_gps & " codigo: " & tipo_hist_gps & " particion:" & particion_hist_gps & " descrip: " & descrip_hist_gps)

            End Try

            ' The connection is closed on the normal path here and again in the outer Catch, so it
            ' is released whether or not a step threw.
            If db_hist_dat_gps IsNot Nothing Then

                If db_hist_dat_gps.State > 0 Then

                    db_hist_dat_gps.Close()

                End If

                db_hist_dat_gps = Nothing

            End If

        Catch ex As Exception

            Err.Clear()

            If db_hist_dat_gps IsNot Nothing Then

                If db_hist_dat_gps.State > 0 Then

                    db_hist_dat_gps.Close()

                End If

                db_hist_dat_gps = Nothing

            End If

            errors_log(ex.Message, "Servidor - Module2.3 - hist_dat_gps" & cuenta_hist_gps & " - " & codigo_hist_gps & " num_part: " & num_part_hist_gps & " codigo: " & tipo_hist_gps & " particion:" & particion_hist_gps & " descrip: " & descrip_hist_gps)

        End Try

    End Function

    ''' <summary>
    ''' Builds a text suffix of " - KEY:value" pieces from the numeric fields; values of zero or
    ''' less count as absent, and when all are absent the result is an empty string.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m3 As String, ByVal num_part_m3 As Integer, ByVal id_bosh_m3 As Integer,
                                       ByVal level_bosh_m3 As Integer, ByVal value_bosh_m3 As Integer, ByVal ph_bosch_m3 As Integer,
                                       ByVal cf_bosch_m3 As Integer, ByVal rg_bosch_m3 As Integer, ByVal pi_bosch_m3 As Integer,
                                       ByVal ai_bosch_m3 As Integer, ByVal ti_bosch_m3 As Integer, ByVal pa_bosch_m3 As Integer, ByVal pt_bosch_m3 As Integer) As String

        Dim descrip_bosh As String = ""

        Dim usr_bosh As New ADODB.Recordset
        Try

            ' The branches are ordered, so only the first present group is reported. For example,
            ' id 0, rg 3, pi 7 gives " - RG:3 - SDI:7", while id 0, rg 0, pi 7, ti 5 gives only "
            ' - SDI:7".
            If id_bosh_m3 > 0 Then

                ' The card id is looked up as a user number in usuarios.
                usr_bosh.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m3 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If usr_bosh.EOF = False Then

                    ' With a matching user, id 12 named N yields " - ID: N - 12 - CRD: 12";
                    ' without one, only " - CRD: 12" is added, followed by TIME and SKED when
                    ' those are positive.
                    descrip_bosh += " - " & "ID: " & usr_bosh.Fields("nombre").Value.ToString & " - " & id_bosh_m3

                End If

                usr_bosh.Close()
                usr_bosh = Nothing

                descrip_bosh += " - " & "CRD: " & id_bosh_m3

                If ti_bosch_m3 > 0 Then

                    descrip_bosh += " - TIME:" & ti_bosch_m3

                End If

                If ai_bosch_m3 > 0 Then

                    descrip_bosh += " - SKED:" & ai_bosch_m3

                End If

            ElseIf rg_bosch_m3 > 0 Then

                descrip_bosh += " - RG:" & rg_bosch_m3

                If pi_bosch_m3 > 0 Then

                    descrip_bosh += " - SDI:" & pi_bosch_m3

                End If

            ElseIf pi_bosch_m3 > 0 Then

                descrip_bosh += " - SDI:" & pi_bosch_m3

            ElseIf ti_bosch_m3 > 0 Then

                descrip_bosh += " - TIME:" & ti_bosch_m3

            ElseIf ai_bosch_m3 > 0 Then

                descrip_bosh += " - SKED:" & ai_bosch_m3

            ElseIf level_bosh_m3 > 0 Then

                descrip_bosh += " - LEVEL:" & level_bosh_m3

                ' VALUE takes precedence over PATH; both are read only when LEVEL is present.
                If value_bosh_m3 > 0 Then

                    descrip_bosh += " - VALUE:" & value_bosh_m3

                ElseIf pa_bosch_m3 > 0 Then

                    descrip_bosh += " - PATH:" & pa_bosch_m3

                End If

            ElseIf ph_bosch_m3 > 0 Then

                descrip_bosh += " - PH:" & ph_bosch_m3

            ElseIf cf_bosch_m3 > 0 Then

                descrip_bosh += " - ICF:" & cf_bosch_m3

            ElseIf pt_bosch_m3 > 0 Then

                descrip_bosh += " - PT:" & pt_bosch_m3

            End If

            Return descrip_bosh

        Catch ex As Exception

            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - mensaje_bosch - " & cuenta_mst_m3)
            If usr_bosh IsNot Nothing AndAlso usr_bosh.State > 0 Then usr_bosh.Close()
            Return descrip_bosh

        End Try

    End Function

    ''' <summary>
    ''' Queues a camera pop-up for an account and zone and returns the pop_up_cam id, or "0" when no
    ''' camera matches or no pop-up row is found.
    ''' </summary>
    Private Function verifica_camera_ip_m3(ByVal cuenta_m3 As String, ByVal us_zn_m3 As String) As String

        ' The zone text is converted to Integer implicitly before the Try, so a non-numeric zone
        ' throws to the caller.
        Dim us_zn As Integer = us_zn_m3
        Dim popup_var As String = "0"

        Try

            Dim select_camera_ip_m3 As New ADODB.Recordset
            ' The account is a bound parameter, while the integer zone is written into the text;
            ' both sides compare zona as a signed integer, so a stored "05" matches 5. Only the
            ' first matching camera row is used.
            select_camera_ip_m3.Open(comando_parametros_sql(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn, cuenta_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If select_camera_ip_m3.EOF = False Then

                Try

                    If Not IsDBNull(select_camera_ip_m3.Fields("vlc_player").Value) Then

                        If select_camera_ip_m3.Fields("vlc_player").Value.ToString = "True" Then

                            ' The insert happens only when no identical pop_up_cam row exists, so
                            ' repeated alarms for the same camera queue one pop-up; the same nine
                            ' values are passed twice, first as the selected row and then as the
                            ' NOT EXISTS filter, in the same order.
                            comando_parametros_sql(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1", select_camera_ip_m3.Fields("cuenta_mst").Value.ToString, select_camera_ip_m3.Fields("direccion_IP").Value.ToString, select_camera_ip_m3.Fields("chrome").Value.ToString, select_camera_ip_m3.Fields("vlc_player").Value.ToString, select_camera_ip_m3.Fields("usuario").Value.ToString, select_camera_ip_m3.Fields("password").Value.ToString, select_camera_ip_m3.Fields("grabador").Value.ToString, select_camera_ip_m3.Fields("area").Value.ToString, select_camera_ip_m3.Fields("tmp_zone").Value.ToString, select_camera_ip_m3.Fields("cuenta_mst").Value.ToString, select_camera_ip_m3.Fields("direccion_IP").Value.ToString, select_camera_ip_m3.Fields("chrome").Value.ToString, select_camera_ip_m3.Fields("vlc_player").Value.ToString, select_camera_ip_m3.Fields("usuario").Value.ToString, select_camera_ip_m3.Fields("password").Value.ToString, select_camera_ip_m3.Fields("grabador").Value.ToString, select_camera_ip_m3.Fields("area").Value.ToString, select_camera_ip_m3.Fields("tmp_zone").Value.ToString).Execute()

                        End If

                    End If

                Catch ex As Exception

                    Err.Clear()

                    eventlog_control.WriteEntry("verifica camera ip m3  - insert into    - " & ex.Message)

                End Try

                Dim id_popup_cam As New ADODB.Recordset

                Try

                    ' The id lookup runs even when vlc_player is not True, so a pop-up queued
                    ' earlier for this account and zone still returns its id.
                    id_popup_cam.Open(comando_parametros_sql(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn, cuenta_m3), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If id_popup_cam.EOF = False Then

                        Dim id_pop_mem_cam As String = id_popup_cam.Fields("id").Value.ToString
                        id_popup_cam.Close()
                        id_popup_cam = Nothing

                        select_camera_ip_m3.Close()
                        select_camera_ip_m3 = Nothing
                        Return id_pop_mem_cam

                    Else

                        If id_popup_cam IsNot Nothing Then
                            If id_popup_cam.State > 0 Then
                                id_popup_cam.Close()
                            End If

                            id_popup_cam = Nothing
                        End If

                    End If

                Catch ex As Exception

                    Err.Clear()

                    eventlog_control.WriteEntry("verifica camera ip m3  - select popupcam    - " & ex.Message)

                    If id_popup_cam IsNot Nothing Then
                        If id_popup_cam.State > 0 Then
                            id_popup_cam.Close()
                        End If

                        id_popup_cam = Nothing
                    End If

                End Try

            End If

            select_camera_ip_m3.Close()
            select_camera_ip_m3 = Nothing

        Catch ex As Exception

            Err.Clear()

            eventlog_control.WriteEntry("verifica camera ip m3  - consulta    - " & ex.Message)

        End Try

        Return popup_var

    End Function

    ''' <summary>
    ''' Returns an unexecuted Command bound to the given connection; callers either call Execute on
    ''' it or pass it to Recordset.Open as the source, where it supplies its own connection.
    ''' </summary>
    Private Function comando_parametros_sql(ByVal conexion_sql As ADODB.Connection, ByVal texto_sql As String, ByVal ParamArray valores_sql As Object()) As ADODB.Command

        Dim comando_sql As New ADODB.Command
        comando_sql.ActiveConnection = conexion_sql
        comando_sql.CommandText = texto_sql
        comando_sql.CommandType = ADODB.CommandTypeEnum.adCmdText

        For Each valor_sql As Object In valores_sql

            ' Every value is sent as a wide-character string input parameter; concatenating with
            ' "" turns Nothing into an empty string, and the declared size is at least 1 so an
            ' empty value still gets a positive size.
            Dim texto_valor As String = "" & valor_sql
            comando_sql.Parameters.Append(comando_sql.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_valor.Length), texto_valor))

        Next

        Return comando_sql

    End Function

End Module
