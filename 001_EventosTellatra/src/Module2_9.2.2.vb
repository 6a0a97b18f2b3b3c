' Records monitoring events into a history table, builds a detail string from panel event fields,
' and queues camera entries for a pop-up list. hist_dat_gps unpacks a 15-slot array and normalises
' the date and time. It passes the event to hist_cuenta, makes sure the hst_gps schema exists and
' is loaded on its own connection, prepares the historia table and inserts one row. Every
' statement that carries values goes through comando_m9, which binds them as positional text
' parameters. Failures are caught and logged at each step instead of raised, so callers see only
' False, "0" or partial text.
Imports System.Globalization
Partial Module Module2_9

    ''' <summary>
    ''' Converts text in exact "dd/MM/yyyy" layout to "yyyy-MM-dd". The invariant culture fixes the
    ''' separators, and any other layout, including single-digit day or month, makes ParseExact
    ''' throw, which hist_dat_gps's outer Try catches.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m9 As String) As String
        ' Leemos la fecha, definiendo el formato origen
        Dim fecha_valor As Date = Date.ParseExact(fecha_m9, "dd/MM/yyyy", CultureInfo.InvariantCulture)
        Return fecha_valor.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function


#Region "Protocolos Historias"
    '----------------------ordinarios-----------------------------
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m9() As Object) As Boolean
        ' The slots are read before the Try, so an array with fewer than 15 elements throws
        ' IndexOutOfRangeException straight to the caller instead of being logged.
        Dim cuenta_mst_m9 As Object = array_hist_dat_gps_m9(0)
        Dim num_part_m9 As Object = array_hist_dat_gps_m9(1)
        Dim codigo_m9 As Object = array_hist_dat_gps_m9(2)
        Dim particion_m9 As Object = array_hist_dat_gps_m9(3)
        Dim hora_m9 As Object = array_hist_dat_gps_m9(4)
        Dim fecha_m9 As Object = array_hist_dat_gps_m9(5)
        Dim tipo_protocolo_teclado As Object = array_hist_dat_gps_m9(6)
        Dim consola_teclado As Object = array_hist_dat_gps_m9(7)
        Dim linea_m9 As Object = array_hist_dat_gps_m9(8)
        Dim opr_m9 As Object = array_hist_dat_gps_m9(9)
        Dim descrip_m9 As Object = array_hist_dat_gps_m9(10)
        Dim prioridad_m9 As Object = array_hist_dat_gps_m9(11)
        Dim lat_m9 As Object = array_hist_dat_gps_m9(12)
        Dim long_m9 As Object = array_hist_dat_gps_m9(13)
        Dim receptor_m9 As Object = array_hist_dat_gps_m9(14)

        Dim fecha_dat_gps As String
        Dim hora_dat_gps As String
        ' The connection starts unopened here. It is handed to carga_db before any Execute below
        ' uses it, and it is closed on both the normal and the error exit.
        Dim dbs_ext_m9 As New ADODB.Connection
        Try
            fecha_dat_gps = fecha_format(fecha_m9)
            ' The time is parsed with the current culture and rewritten on a 24-hour clock, so
            ' "3:05:09 PM" becomes "15:05:09".
            hora_dat_gps = Format(DateTime.Parse(hora_m9), "HH:mm:ss")
            ' hist_cuenta gets the account value as received, because the next line replaces
            ' cuenta_mst_m9 with the result of val_cuenta_id, and only the historia insert sees
            ' that converted value.
            hist_cuenta(fecha_dat_gps, hora_dat_gps, cuenta_mst_m9, codigo_m9, particion_m9, num_part_m9, linea_m9, opr_m9, descrip_m9)
            cuenta_mst_m9 = val_cuenta_id(cuenta_mst_m9)
            Dim db_name_dat_gps As String = "hst_gps"
            Dim rs_crear_tabla As ADODB.Recordset
            ' The loop leaves only through Exit While, after the schema check and the carga_db
            ' call finish without an exception. Each failed pass releases the recordset and
            ' base_ver and calls base_datver before trying again.
            While (1)
                rs_crear_tabla = New ADODB.Recordset
                Try
                    ' An empty result (EOF) means the schema is missing, so crear_basdat creates
                    ' it before carga_db runs. When the schema is found, carga_db runs directly.
                    rs_crear_tabla.Open("select schema_name from schemata WHERE schema_name = '" & db_name_dat_gps & "'", base_ver)
                    If rs_crear_tabla.EOF Then
                        If crear_basdat(base_ver, db_name_dat_gps) = True Then
                            If carga_db(dbs_ext_m9, db_name_dat_gps) Then
                            End If
                        End If
                    Else
                        carga_db(dbs_ext_m9, db_name_dat_gps)
                    End If
                    rs_crear_tabla.Close()
                    rs_crear_tabla = Nothing
                    Exit While
                Catch ex As Exception
                    ' Err.Clear resets the legacy VB error object so the exception leaves no trace
                    ' for the next pass.
                    Err.Clear()
                    If rs_crear_tabla IsNot Nothing Then
                        If rs_crear_tabla.State > 0 Then
                            rs_crear_tabla.Close()
                        Else
                            rs_crear_tabla = Nothing
                        End If
                    End If
                    ' base_ver is closed, or dropped when already closed, before base_datver is
                    ' called, so the retry starts from that call rather than a half-used
                    ' connection.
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
                ' The column set here already includes receptor, linea and id_disp, so a newly
                ' created table needs none of the ALTER steps below. A failure is logged but does
                ' not stop the insert attempt.
                dbs_ext_m9.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m9 & " - " & codigo_m9 & " num_part: " & num_part_m9 & " codigo: " & linea_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
            End Try
            Try
                ' This and the next two ALTERs add a column to a historia table that lacks it.
                ' When the column already exists the statement throws, and the empty Catch
                ' swallows it, so the steps can repeat on every event.
                dbs_ext_m9.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                dbs_ext_m9.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                dbs_ext_m9.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try
            Try

                ' Binding is purely positional: the nth value after the SQL fills the nth ?. The
                ' column list and the argument list must stay in the same order and both hold 18
                ' entries. The local names do not follow the callers' slots: codigo_m9 holds the
                ' account name, linea_m9 the code, opr_m9 the type, tipo_protocolo_teclado and
                ' consola_teclado the latitude and longitude, lat_m9 and long_m9 the receiver and
                ' line, receptor_m9 the device id, so each value lands in its own column.
                comando_m9(dbs_ext_m9, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_mst_m9, fecha_mon, prioridad_m9, hora_mon, codigo_m9, particion_m9, opr_m9, linea_m9, descrip_m9, num_part_m9, hora_dat_gps, fecha_dat_gps, "Registro Automático del Sistema", lat_m9, long_m9, tipo_protocolo_teclado, consola_teclado, receptor_m9).Execute(, , ADODB.CommandTypeEnum.adCmdText)
                ' True is set only after the insert executes. Any earlier exception leaves the
                ' function's default False.
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m9 & " - " & codigo_m9 & " num_part: " & num_part_m9 & " codigo: " & linea_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
            End Try
            ' This is the normal-path release of the per-call connection. The outer Catch repeats
            ' it for failures that happen before this point.
            If dbs_ext_m9 IsNot Nothing Then
                If dbs_ext_m9.State > 0 Then dbs_ext_m9.Close()
                dbs_ext_m9 = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If dbs_ext_m9 IsNot Nothing Then
                If dbs_ext_m9.State > 0 Then dbs_ext_m9.Close()
                dbs_ext_m9 = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.9 - hist_dat_gps" & cuenta_mst_m9 & " - " & codigo_m9 & " num_part: " & num_part_m9 & " codigo: " & linea_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
        End Try
    End Function
#End Region

#Region "Setup Central"
    ''' <summary>
    ''' Builds the detail text from the first positive field in this order: id, rg, pi, ti, ai,
    ''' level, ph, cf, pt. Only the id, rg and level branches append extra fields. With every field
    ''' zero the result is an empty string, and on an exception, which is logged, the text so far.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m9 As String, ByVal num_part_m9 As Integer, ByVal id_bosh_m9 As Integer, ByVal level_bosh_m9 As Integer, ByVal value_bosh_m9 As Integer, ByVal ph_bosch_m9 As Integer, ByVal cf_bosch_m9 As Integer, ByVal rg_bosch_m9 As Integer, ByVal pi_bosch_m9 As Integer, ByVal ai_bosch_m9 As Integer, ByVal ti_bosch_m9 As Integer, ByVal pa_bosch_m9 As Integer, ByVal pt_bosch_m9 As Integer) As String
        Dim tmp_data_m9 As String = ""
        Dim rs_id_bosch_m9 As New ADODB.Recordset
        Try
            If id_bosh_m9 > 0 Then
                ' This looks up the display name on the shared dbs connection. Whether or not a
                ' user matches, " - CRD: id" is appended, so id 5 with no match, ti 0 and ai 7
                ' yields " - CRD: 5 - SKED:7".
                rs_id_bosch_m9.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m9 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_id_bosch_m9.EOF Then
                    tmp_data_m9 = tmp_data_m9 & " - ID: " & rs_id_bosch_m9.Fields("nombre").Value.ToString & " - " & id_bosh_m9
                End If
                rs_id_bosch_m9.Close()
                rs_id_bosch_m9 = Nothing
                tmp_data_m9 = tmp_data_m9 & " - CRD: " & id_bosh_m9
                If ti_bosch_m9 > 0 Then
                    tmp_data_m9 = tmp_data_m9 & " - TIME:" & ti_bosch_m9
                End If
                If ai_bosch_m9 > 0 Then
                    tmp_data_m9 = tmp_data_m9 & " - SKED:" & ai_bosch_m9
                End If
            ElseIf rg_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - RG:" & rg_bosch_m9
                If pi_bosch_m9 > 0 Then
                    tmp_data_m9 = tmp_data_m9 & " - SDI:" & pi_bosch_m9
                End If
            ElseIf pi_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - SDI:" & pi_bosch_m9
            ElseIf ti_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - TIME:" & ti_bosch_m9
            ElseIf ai_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - SKED:" & ai_bosch_m9
            ElseIf level_bosh_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - LEVEL:" & level_bosh_m9
                ' VALUE takes precedence over PATH. Level 3 with value 0 and pa 2 gives " -
                ' LEVEL:3 - PATH:2", and with value 9 the PATH is dropped.
                If value_bosh_m9 > 0 Then
                    tmp_data_m9 = tmp_data_m9 & " - VALUE:" & value_bosh_m9
                ElseIf pa_bosch_m9 > 0 Then
                    tmp_data_m9 = tmp_data_m9 & " - PATH:" & pa_bosch_m9
                End If
            ElseIf ph_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - PH:" & ph_bosch_m9
            ElseIf cf_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - ICF:" & cf_bosch_m9
            ElseIf pt_bosch_m9 > 0 Then
                tmp_data_m9 = tmp_data_m9 & " - PT:" & pt_bosch_m9
            End If
            Return tmp_data_m9
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - mensaje_bosch - " & cuenta_mst_m9)
            ' The recordset is closed here only when the exception left it open. When the id
            ' branch finished normally, it is already Nothing.
            If rs_id_bosch_m9 IsNot Nothing AndAlso rs_id_bosch_m9.State > 0 Then rs_id_bosch_m9.Close()
            Return tmp_data_m9
        End Try
    End Function
#End Region

#Region "Camera IP"
    ''' <summary>
    ''' Returns the pop_up_cam id for the account and zone, or "0" when no camera or pop-up row
    ''' matches or a query fails. The zone text is converted to Integer before the Try, so
    ''' non-numeric input throws to the caller. Both sides compare as numbers, so a stored zona of
    ''' "03" matches 3.
    ''' </summary>
    Private Function verifica_camera_ip_m9(ByVal cuenta_m9 As String, ByVal us_zn_m9 As String) As String
        Dim zona_m9 As Integer
        zona_m9 = us_zn_m9
        verifica_camera_ip_m9 = "0"
        Try
            Dim rs_verif_camera_ip_m9 As ADODB.Recordset
            rs_verif_camera_ip_m9 = New ADODB.Recordset
            rs_verif_camera_ip_m9.Open(comando_m9(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zona_m9, cuenta_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_verif_camera_ip_m9.EOF Then
                'TRANSFERENCIA A POP UP CAM
                Try
                    'Agregar a la lista the cameras----------------------
                    If Not IsDBNull(rs_verif_camera_ip_m9.Fields("vlc_player").Value) Then
                        If rs_verif_camera_ip_m9.Fields("vlc_player").Value.ToString = "True" Then
                            ' The camera row is copied only when vlc_player is non-null and its
                            ' text is "True". The 18 values are the nine fields twice: first for
                            ' the SELECT list, then for the NOT EXISTS check. An identical
                            ' pop_up_cam row therefore blocks a duplicate insert.
                            comando_m9(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1", rs_verif_camera_ip_m9.Fields("cuenta_mst").Value.ToString, rs_verif_camera_ip_m9.Fields("direccion_IP").Value.ToString, rs_verif_camera_ip_m9.Fields("chrome").Value.ToString, rs_verif_camera_ip_m9.Fields("vlc_player").Value.ToString, rs_verif_camera_ip_m9.Fields("usuario").Value.ToString, rs_verif_camera_ip_m9.Fields("password").Value.ToString, rs_verif_camera_ip_m9.Fields("grabador").Value.ToString, rs_verif_camera_ip_m9.Fields("area").Value.ToString, rs_verif_camera_ip_m9.Fields("tmp_zone").Value.ToString, rs_verif_camera_ip_m9.Fields("cuenta_mst").Value.ToString, rs_verif_camera_ip_m9.Fields("direccion_IP").Value.ToString, rs_verif_camera_ip_m9.Fields("chrome").Value.ToString, rs_verif_camera_ip_m9.Fields("vlc_player").Value.ToString, rs_verif_camera_ip_m9.Fields("usuario").Value.ToString, rs_verif_camera_ip_m9.Fields("password").Value.ToString, rs_verif_camera_ip_m9.Fields("grabador").Value.ToString, rs_verif_camera_ip_m9.Fields("area").Value.ToString, rs_verif_camera_ip_m9.Fields("tmp_zone").Value.ToString).Execute()
                        End If
                    End If
                    '----------------------------------------------------
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m9  - insert into    - " & ex.Message)
                End Try
                Dim rs_tmp_cam_ip_m9 As New ADODB.Recordset
                Try
                    ' This runs even when no insert happened, so a pop_up_cam row left from an
                    ' earlier event for the same account and zone is still found. The id of the
                    ' first row returned is used.
                    rs_tmp_cam_ip_m9.Open(comando_m9(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zona_m9, cuenta_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_tmp_cam_ip_m9.EOF Then
                        Dim id_pop_m9 As String
                        id_pop_m9 = rs_tmp_cam_ip_m9.Fields("id").Value.ToString
                        rs_tmp_cam_ip_m9.Close()
                        rs_tmp_cam_ip_m9 = Nothing
                        rs_verif_camera_ip_m9.Close()
                        rs_verif_camera_ip_m9 = Nothing
                        ' Both recordsets are closed before this early return because the Close
                        ' calls after the If are skipped.
                        Return id_pop_m9
                    Else
                        If rs_tmp_cam_ip_m9 IsNot Nothing Then
                            If rs_tmp_cam_ip_m9.State > 0 Then
                                rs_tmp_cam_ip_m9.Close()
                            End If
                            rs_tmp_cam_ip_m9 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m9  - select popupcam    - " & ex.Message)
                    If rs_tmp_cam_ip_m9 IsNot Nothing Then
                        If rs_tmp_cam_ip_m9.State > 0 Then
                            rs_tmp_cam_ip_m9.Close()
                        End If
                        rs_tmp_cam_ip_m9 = Nothing
                    End If
                End Try
            End If
            ' The camera recordset is closed here when no pop-up id was returned. The result then
            ' stays "0".
            rs_verif_camera_ip_m9.Close()
            rs_verif_camera_ip_m9 = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m9  - consulta    - " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Builds a command without running it. Callers chain Execute or pass it to Recordset.Open.
    ''' Each extra value becomes an adVarChar input parameter in argument order. Nothing and DBNull
    ''' become empty text, and size is the text length raised to at least 1, so 42 binds as "42"
    ''' with size 2 and Nothing as "" with size 1.
    ''' </summary>
    Private Function comando_m9(ByVal conexion_m9 As ADODB.Connection, ByVal sql_m9 As String, ByVal ParamArray valores_m9() As Object) As ADODB.Command
        Dim cmd_m9 As New ADODB.Command
        cmd_m9.ActiveConnection = conexion_m9
        cmd_m9.CommandText = sql_m9
        cmd_m9.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor_m9 As Object In valores_m9
            Dim texto_m9 As String = ""
            If valor_m9 IsNot Nothing AndAlso Not IsDBNull(valor_m9) Then
                texto_m9 = CStr(valor_m9)
            End If
            cmd_m9.Parameters.Append(cmd_m9.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_m9.Length), texto_m9))
        Next
        Return cmd_m9
    End Function

End Module
