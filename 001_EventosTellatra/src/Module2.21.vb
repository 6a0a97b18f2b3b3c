' Records alarm and GPS events in a per-account history and builds related event data through
' ADODB. hist_dat_gps unpacks an event array and reformats its date and time. It then makes sure
' the hst_gps schema and the historia table with its later columns exist before inserting the row.
' mensaje_bosch turns a set of numeric event fields into a text suffix. verifica_camera_ip matches
' an account and zone to a configured camera, queues a pop-up row for it and returns that row's
' id. The methods share the module-level connections dbs and base_ver and the module values
' fecha_mon and hora_mon, and they bind SQL values through comando_sql.
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Security.Cryptography
Imports ADODB


Partial Module Module2
    ''' <summary>
    ''' Converts day-first text such as "dd/MM/yyyy" into year-first "yyyy-MM-dd". ParseExact with
    ''' the invariant culture throws if the input does not match that pattern exactly, so callers
    ''' must catch the exception.
    ''' </summary>
    Private Function fecha_format(fecha_m0 As String) As String
        Dim myDateTime As DateTime
        myDateTime = DateTime.ParseExact(fecha_m0, "dd/MM/yyyy", CultureInfo.InvariantCulture)
        fecha_format = myDateTime.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Builds a text command whose values are bound positionally to the "?" markers in sql_m0, so
    ''' the values must be passed in marker order.
    ''' </summary>
    Private Function comando_sql(conn_m0 As Connection, sql_m0 As String, ParamArray valores_m0() As Object) As ADODB.Command
        Dim cmd_m0 As ADODB.Command = New ADODB.Command
        cmd_m0.ActiveConnection = conn_m0
        cmd_m0.CommandText = sql_m0
        cmd_m0.CommandType = CommandTypeEnum.adCmdText
        For Each valor_m0 As Object In valores_m0
            ' Concatenating with "" turns Nothing into an empty string and any other value into
            ' its text form, so every parameter is bound as a string.
            Dim texto_m0 As String = "" & valor_m0
            ' The size is at least 1, so an empty value still gets a declared length. For example,
            ' 42 and Nothing give "42" with size 2 and "" with size 1.
            cmd_m0.Parameters.Append(cmd_m0.CreateParameter(, DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_m0.Length), texto_m0))
        Next
        Return cmd_m0
    End Function
    ''' <summary>
    ''' Expects at least 15 elements in the order read below. The result is True once the history
    ''' row is written; failures are reported only through errors_log.
    ''' </summary>
    Private Function hist_dat_gps(array_hist_dat_gps_m0() As Object) As Boolean
        Dim cuenta_mst_m0 = array_hist_dat_gps_m0(0)
        Dim num_part_m0 = array_hist_dat_gps_m0(1)
        Dim nombre_m0 = array_hist_dat_gps_m0(2)
        Dim particion_m0 = array_hist_dat_gps_m0(3)
        Dim hora_m0 = array_hist_dat_gps_m0(4)
        Dim fecha_m0 = array_hist_dat_gps_m0(5)
        Dim latitud_m0 = array_hist_dat_gps_m0(6)
        Dim longitud_m0 = array_hist_dat_gps_m0(7)
        Dim codigo_m0 = array_hist_dat_gps_m0(8)
        Dim tipo_evento_m0 = array_hist_dat_gps_m0(9)
        Dim descripcion_m0 = array_hist_dat_gps_m0(10)
        Dim prioridad_m0 = array_hist_dat_gps_m0(11)
        Dim receptor_m0 = array_hist_dat_gps_m0(12)
        Dim linea_m0 = array_hist_dat_gps_m0(13)
        Dim id_disp_m0 = array_hist_dat_gps_m0(14)
        Dim fecha_d_m0 As String
        Dim hora_d_m0 As String
        Dim conn_hist_dat_gps As Connection = New Connection
        Try
            ' The history date is stored as "yyyy-MM-dd". The time is reparsed with the current
            ' culture and written as 24-hour "HH:mm:ss", so "3:05 PM" becomes "15:05:00".
            fecha_d_m0 = fecha_format(fecha_m0)
            hora_d_m0 = Format(DateTime.Parse(hora_m0), "HH:mm:ss")
            ' hist_cuenta receives the account exactly as it arrived. The value is replaced by
            ' val_cuenta_id only afterwards, so the insert and the later error messages use the
            ' converted account.
            hist_cuenta(fecha_d_m0, hora_d_m0, cuenta_mst_m0, nombre_m0, particion_m0, num_part_m0, codigo_m0, tipo_evento_m0, descripcion_m0)
            cuenta_mst_m0 = val_cuenta_id(cuenta_mst_m0)
            Dim tbl_crt_historia_m0 As String = "hst_gps"
            Dim rs_tbl_crt_historia_m0 As Recordset
            ' Retries until the schema lookup and load complete without an exception. Each failure
            ' closes base_ver and reconnects it through base_datver before the next try, so the
            ' loop only ends once that sequence succeeds.
            While True
                rs_tbl_crt_historia_m0 = New Recordset
                Try
                    rs_tbl_crt_historia_m0.Open("select schema_name from schemata WHERE schema_name = '" & tbl_crt_historia_m0 & "'", base_ver)
                    ' With no schema row, the schema is created first and only then loaded. If
                    ' crear_basdat returns False, carga_db is skipped, yet the loop still exits
                    ' normally.
                    If rs_tbl_crt_historia_m0.EOF = True Then
                        If crear_basdat(base_ver, tbl_crt_historia_m0) = True Then
                            If carga_db(conn_hist_dat_gps, tbl_crt_historia_m0) = True Then
                            End If
                        End If
                    Else
                        carga_db(conn_hist_dat_gps, tbl_crt_historia_m0)
                    End If
                    rs_tbl_crt_historia_m0.Close()
                    rs_tbl_crt_historia_m0 = Nothing
                    Exit While
                Catch ex1 As Exception
                    Err.Clear()
                    If rs_tbl_crt_historia_m0 IsNot Nothing Then
                        If rs_tbl_crt_historia_m0.State > 0 Then
                            rs_tbl_crt_historia_m0.Close()
                        Else
                            rs_tbl_crt_historia_m0 = Nothing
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
                ' Runs on conn_hist_dat_gps as prepared by carga_db. An error here is logged, but
                ' the method still goes on to the column additions and the insert.
                conn_hist_dat_gps.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m0 & " - " & nombre_m0 & " num_part: " & num_part_m0 & " codigo: " & codigo_m0 & " particion:" & particion_m0 & " descrip: " & descripcion_m0)
            End Try

            Try
                ' Each ALTER sits in its own empty Try because adding a column that already exists
                ' raises an error. Keeping them separate lets the other additions still run.
                conn_hist_dat_gps.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                conn_hist_dat_gps.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                conn_hist_dat_gps.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try
            Try
                ' The 18 values follow the column list in order. fecha and hora come from the
                ' module values fecha_mon and hora_mon rather than from the array, and opr is
                ' fixed text.
                comando_sql(conn_hist_dat_gps, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_mst_m0, fecha_mon, prioridad_m0, hora_mon, nombre_m0, particion_m0, tipo_evento_m0, codigo_m0, descripcion_m0, num_part_m0, hora_d_m0, fecha_d_m0, "Registro Automático del Sistema", receptor_m0, linea_m0, latitud_m0, longitud_m0, id_disp_m0).Execute()
                ' The result is set only here, so any failure before or during the insert leaves
                ' the default False.
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m0 & " - " & nombre_m0 & " num_part: " & num_part_m0 & " codigo: " & codigo_m0 & " particion:" & particion_m0 & " descrip: " & descripcion_m0)
            End Try
            ' The connection is closed and released on the normal path here and on the error path
            ' below, so neither path leaves it open.
            If conn_hist_dat_gps IsNot Nothing Then
                If conn_hist_dat_gps.State > 0 Then
                    conn_hist_dat_gps.Close()
                End If
                conn_hist_dat_gps = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If conn_hist_dat_gps IsNot Nothing Then
                If conn_hist_dat_gps.State > 0 Then
                    conn_hist_dat_gps.Close()
                End If
                conn_hist_dat_gps = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.0 - hist_dat_gps" & cuenta_mst_m0 & " - " & nombre_m0 & " num_part: " & num_part_m0 & " codigo: " & codigo_m0 & " particion:" & particion_m0 & " descrip: " & descripcion_m0)
        End Try
    End Function
    ''' <summary>
    ''' Appends only the first group that has a nonzero value, checked in the order id, rg, pi, ti,
    ''' ai, level, ph, cf, pt. For example, id 0, rg 3 and pi 5 give " - RG:3 - SDI:5". The text
    ''' starts with " - " so the caller can append it directly. When an exception occurs it is
    ''' logged and the text built so far is returned.
    ''' </summary>
    Private Function mensaje_bosch(cuenta_mst_m0 As String, num_part_m0 As Integer, id_bosh_m0 As Integer, level_bosh_m0 As Integer, value_bosh_m0 As Integer, ph_bosch_m0 As Integer, cf_bosch_m0 As Integer, rg_bosch_m0 As Integer, pi_bosch_m0 As Integer, ai_bosch_m0 As Integer, ti_bosch_m0 As Integer, pa_bosch_m0 As Integer, pt_bosch_m0 As Integer) As String
        Dim msg_out As String = ""
        Dim rs_apellido_id_bosch_m0 As Recordset = New Recordset
        Try
            ' A nonzero id takes precedence over every other field and ignores rg, pi, level, ph,
            ' cf and pt. For example, id 7 with no matching user, ti 0 and ai 2 gives " - CRD: 7 -
            ' SKED:2".
            If id_bosh_m0 > 0 Then
                rs_apellido_id_bosch_m0.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_apellido_id_bosch_m0.EOF = False Then
                    msg_out = msg_out & " - ID: " & rs_apellido_id_bosch_m0.Fields("nombre").Value.ToString & " - " & id_bosh_m0
                End If
                rs_apellido_id_bosch_m0.Close()
                ' The recordset is set to Nothing after closing, which is why the handler below
                ' checks for Nothing before checking State.
                rs_apellido_id_bosch_m0 = Nothing
                msg_out = msg_out & " - CRD: " & id_bosh_m0
                If ti_bosch_m0 > 0 Then
                    msg_out = msg_out & " - TIME:" & ti_bosch_m0
                End If
                If ai_bosch_m0 > 0 Then
                    msg_out = msg_out & " - SKED:" & ai_bosch_m0
                End If
            ElseIf rg_bosch_m0 > 0 Then
                msg_out = msg_out & " - RG:" & rg_bosch_m0
                If pi_bosch_m0 > 0 Then
                    msg_out = msg_out & " - SDI:" & pi_bosch_m0
                End If
            ElseIf pi_bosch_m0 > 0 Then
                msg_out = msg_out & " - SDI:" & pi_bosch_m0
            ElseIf ti_bosch_m0 > 0 Then
                msg_out = msg_out & " - TIME:" & ti_bosch_m0
            ElseIf ai_bosch_m0 > 0 Then
                msg_out = msg_out & " - SKED:" & ai_bosch_m0
            ElseIf level_bosh_m0 > 0 Then
                msg_out = msg_out & " - LEVEL:" & level_bosh_m0
                ' Within the level group, a nonzero value is shown in place of the path, and the
                ' path appears only when value is zero.
                If value_bosh_m0 > 0 Then
                    msg_out = msg_out & " - VALUE:" & value_bosh_m0
                ElseIf pa_bosch_m0 > 0 Then
                    msg_out = msg_out & " - PATH:" & pa_bosch_m0
                End If
            ElseIf ph_bosch_m0 > 0 Then
                msg_out = msg_out & " - PH:" & ph_bosch_m0
            ElseIf cf_bosch_m0 > 0 Then
                msg_out = msg_out & " - ICF:" & cf_bosch_m0
            ElseIf pt_bosch_m0 > 0 Then
                msg_out = msg_out & " - PT:" & pt_bosch_m0
            End If

            mensaje_bosch = msg_out

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - mensaje_bosch - " & cuenta_mst_m0)
            ' On other branches the recordset was never opened, so its State is 0 and nothing is
            ' closed.
            If rs_apellido_id_bosch_m0 IsNot Nothing AndAlso rs_apellido_id_bosch_m0.State > 0 Then rs_apellido_id_bosch_m0.Close()
            Return msg_out
        End Try
    End Function
    Private Function verifica_camera_ip(cuenta_m0 As String, us_zn_m0 As String) As String
        ' The conversion runs before the Try, so a zone that is not numeric throws to the caller
        ' instead of returning "0".
        Dim zone_negada_m0 As Integer = CInt(us_zn_m0)
        verifica_camera_ip = "0"
        Try
            Dim rst_schedules_m0 As Recordset = New Recordset
            ' The account is bound as a parameter, while the zone is embedded as an integer. Zones
            ' are compared after CAST to a signed number, so stored text like "05" matches 5.
            rst_schedules_m0.Open(comando_sql(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zone_negada_m0 & "", cuenta_m0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rst_schedules_m0.EOF = False Then
                Try
                    If IsDBNull(rst_schedules_m0.Fields("vlc_player").Value) = False Then
                        If rst_schedules_m0.Fields("vlc_player").Value.ToString = "True" Then
                            ' Inserts the camera row into pop_up_cam only when no identical row
                            ' exists there yet, which keeps repeated events for the same zone from
                            ' duplicating the pop-up. The nine values are therefore passed twice,
                            ' once for the select and once for the NOT EXISTS check.
                            comando_sql(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1",
                                rst_schedules_m0.Fields("cuenta_mst").Value.ToString, rst_schedules_m0.Fields("direccion_IP").Value.ToString, rst_schedules_m0.Fields("chrome").Value.ToString, rst_schedules_m0.Fields("vlc_player").Value.ToString, rst_schedules_m0.Fields("usuario").Value.ToString, rst_schedules_m0.Fields("password").Value.ToString, rst_schedules_m0.Fields("grabador").Value.ToString, rst_schedules_m0.Fields("area").Value.ToString, rst_schedules_m0.Fields("tmp_zone").Value.ToString,
                                rst_schedules_m0.Fields("cuenta_mst").Value.ToString, rst_schedules_m0.Fields("direccion_IP").Value.ToString, rst_schedules_m0.Fields("chrome").Value.ToString, rst_schedules_m0.Fields("vlc_player").Value.ToString, rst_schedules_m0.Fields("usuario").Value.ToString, rst_schedules_m0.Fields("password").Value.ToString, rst_schedules_m0.Fields("grabador").Value.ToString, rst_schedules_m0.Fields("area").Value.ToString, rst_schedules_m0.Fields("tmp_zone").Value.ToString).Execute()
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' An insert failure is only logged, and the pop_up_cam lookup below still
                    ' runs.
                    eventlog_control.WriteEntry("verifica camera ip m0  - insert into    - " & ex.Message)
                End Try
                Dim rst_pop_up_cam_m0 As Recordset = New Recordset
                Try
                    ' The lookup runs whether or not a row was just inserted, so a pop-up queued
                    ' earlier for this account and zone still returns its id.
                    rst_pop_up_cam_m0.Open(comando_sql(dbs, "Select cuenta_mst, CAST(zona AS SIGNED) as tmp_zone, id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zone_negada_m0 & "", cuenta_m0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_pop_up_cam_m0.EOF = False Then
                        Dim id_camera_f_m0 As String = rst_pop_up_cam_m0.Fields("id").Value.ToString
                        If rst_pop_up_cam_m0 IsNot Nothing Then
                            If rst_pop_up_cam_m0.State > 0 Then
                                rst_pop_up_cam_m0.Close()
                            End If
                            rst_pop_up_cam_m0 = Nothing
                        End If
                        ' Returns the id of the first matching pop_up_cam row as text. "0" means
                        ' no match.
                        verifica_camera_ip = id_camera_f_m0
                        rst_schedules_m0.Close()
                        rst_schedules_m0 = Nothing
                        Exit Function
                    Else
                        If rst_pop_up_cam_m0 IsNot Nothing Then
                            If rst_pop_up_cam_m0.State > 0 Then
                                rst_pop_up_cam_m0.Close()
                            End If
                            rst_pop_up_cam_m0 = Nothing
                        End If
                        verifica_camera_ip = "0"
                        rst_schedules_m0.Close()
                        rst_schedules_m0 = Nothing
                        Exit Function
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m0  - verifica_camera_ip    - " & ex.Message)
                    If rst_pop_up_cam_m0 IsNot Nothing Then
                        If rst_pop_up_cam_m0.State > 0 Then
                            rst_pop_up_cam_m0.Close()
                        End If
                        rst_pop_up_cam_m0 = Nothing
                    End If
                End Try
            End If
            ' Reached when no camera row matched or the pop_up_cam lookup failed. In both cases
            ' the result is "0".
            rst_schedules_m0.Close()
            rst_schedules_m0 = Nothing
            verifica_camera_ip = "0"
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m0  - consulta    - " & ex.Message)
            verifica_camera_ip = "0"
        End Try
    End Function

End Module
