' Records located alarm events into a historia table, builds detail text for panel events, and
' queues camera pop-ups for an account and zone, all through ADODB connections and commands.
' hist_dat_gps first passes the event to hist_cuenta. It then loops until a schemata lookup for
' hst_gps succeeds, using crear_basdat and carga_db to open db_base, before making sure the
' table's columns exist and inserting one row. Every parameterized statement builds its parameters
' with agregar_parametro_m6, so values are bound as text in the order their placeholders appear.
' verifica_camera_ip_m6 reads camaraip and pop_up_cam through the shared dbs connection and
' returns a pop-up id or "0".
Imports ADODB

Partial Module Module2_6

    ''' <summary>
    ''' Only a day-first string with two-digit day and month and a four-digit year parses, and it
    ''' comes back as year-month-day with dashes. Any other shape makes ParseExact throw, and
    ''' hist_dat_gps catches that in its outer handler.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m6 As String) As String
        Return Date.ParseExact(fecha_m6, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub agregar_parametro_m6(ByVal comando_m6 As Command, ByVal valor_m6 As Object)
        ' Concatenating with "" turns Nothing into an empty string and any other value into its
        ' string form, so every parameter is bound as wide text.
        Dim texto_m6 As String = "" & valor_m6
        ' The size is the text length with a floor of 1, so an empty value still gets size 1.
        ' Parameters are unnamed, so they pair with ? placeholders purely by the order they are
        ' appended.
        comando_m6.Parameters.Append(comando_m6.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto_m6.Length, 1), texto_m6))
    End Sub

    ''' <summary>
    ''' The function returns True only after the insert executes; every other path leaves the
    ''' default False.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m6 As Object()) As Boolean
        ' The array needs at least 15 elements in this fixed order. These reads sit before the
        ' Try, so a shorter array throws to the caller instead of being logged.
        Dim cuenta_mst_m6 = array_hist_dat_gps_m6(0)
        Dim num_part_m6 = array_hist_dat_gps_m6(1)
        Dim id_m6 = array_hist_dat_gps_m6(2)
        Dim code_m6 = array_hist_dat_gps_m6(3)
        Dim hora_m6 = array_hist_dat_gps_m6(4)
        Dim fecha_m6 = array_hist_dat_gps_m6(5)
        Dim type_m6 = array_hist_dat_gps_m6(6)
        Dim area_m6 = array_hist_dat_gps_m6(7)
        Dim pr_m6 = array_hist_dat_gps_m6(8)
        Dim opr_m6 = array_hist_dat_gps_m6(9)
        Dim descr_m6 = array_hist_dat_gps_m6(10)
        Dim coord_m6 = array_hist_dat_gps_m6(11)
        Dim rcp_m6 = array_hist_dat_gps_m6(12)
        Dim num_linea_m6 = array_hist_dat_gps_m6(13)
        Dim id_disp_m6 = array_hist_dat_gps_m6(14)
        Dim fecha_format_m6 As String
        Dim hora_format_m6 As String
        Dim db_base As New Connection
        Try
            fecha_format_m6 = fecha_format(fecha_m6)
            ' The time is parsed with the current culture and rewritten in 24-hour form, so "3:05
            ' PM" becomes "15:05:00".
            hora_format_m6 = Format(Date.Parse(hora_m6), "HH:mm:ss")
            ' hist_cuenta gets the account as received. The next line replaces it with
            ' val_cuenta_id's result, which is what the insert and the log messages use.
            hist_cuenta(fecha_format_m6, hora_format_m6, cuenta_mst_m6, id_m6, code_m6, num_part_m6, pr_m6, opr_m6, descr_m6)
            cuenta_mst_m6 = val_cuenta_id(cuenta_mst_m6)
            Dim tabla = "hst_gps"
            Dim vrf_tabla As Recordset
            ' The loop repeats until the schemata check and loading finish without an exception,
            ' with no limit on retries.
            While True
                vrf_tabla = New Recordset
                Try
                    vrf_tabla.Open("select schema_name from schemata WHERE schema_name = '" & tabla & "'", base_ver, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)
                    ' EOF means no schema row named hst_gps exists, so crear_basdat runs first and
                    ' carga_db runs only if it returns True. Otherwise carga_db runs directly, and
                    ' its result is not checked in either branch.
                    If vrf_tabla.EOF() Then
                        If crear_basdat(base_ver, tabla) Then
                            If carga_db(db_base, tabla) Then
                            End If
                        End If
                    Else
                        carga_db(db_base, tabla)
                    End If
                    vrf_tabla.Close()
                    vrf_tabla = Nothing
                    Exit While
                Catch ex As Exception
                    Err.Clear()
                    ' In the handler an open recordset is only closed, while a closed one is set
                    ' to Nothing. The next pass creates a new recordset either way.
                    If vrf_tabla Is Nothing = False Then
                        If vrf_tabla.State > 0 Then
                            vrf_tabla.Close()
                        Else
                            vrf_tabla = Nothing
                        End If
                    End If
                    ' base_ver gets the same close-or-release treatment, then base_datver is
                    ' called before the loop tries again.
                    If base_ver Is Nothing = False Then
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
                ' The historia table is created on first use. A failure here is logged, but
                ' execution still goes on to the ALTERs and the insert.
                db_base.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m6 & " - " & id_m6 & " num_part: " & num_part_m6 & " codigo: " & pr_m6 & " particion:" & code_m6 & " descrip: " & descr_m6)
            End Try
            ' These three ALTERs add columns that an older historia table may lack. When a column
            ' already exists the statement fails, and the empty Catch ignores it.
            Try
                db_base.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                db_base.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                db_base.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try
            Try
                Dim cmd_historia As New Command
                cmd_historia.ActiveConnection = db_base
                cmd_historia.CommandType = CommandTypeEnum.adCmdText
                ' Binding is positional, so the Nth append fills the Nth listed column. For
                ' example, the third append fills prioridad, and the sixteenth and seventeenth
                ' fill latitud and longitud. Reordering either the column list or the calls below
                ' changes where each value lands.
                cmd_historia.CommandText = "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                agregar_parametro_m6(cmd_historia, cuenta_mst_m6)
                ' fecha_mon and hora_mon are module-level values, not array fields, and they fill
                ' fecha and hora. The event's own formatted date and time go to fecha_d and
                ' hora_d.
                agregar_parametro_m6(cmd_historia, fecha_mon)
                agregar_parametro_m6(cmd_historia, coord_m6)
                agregar_parametro_m6(cmd_historia, hora_mon)
                agregar_parametro_m6(cmd_historia, id_m6)
                agregar_parametro_m6(cmd_historia, code_m6)
                agregar_parametro_m6(cmd_historia, opr_m6)
                agregar_parametro_m6(cmd_historia, pr_m6)
                agregar_parametro_m6(cmd_historia, descr_m6)
                agregar_parametro_m6(cmd_historia, num_part_m6)
                agregar_parametro_m6(cmd_historia, hora_format_m6)
                agregar_parametro_m6(cmd_historia, fecha_format_m6)
                ' This fixed text fills the opr column for every row.
                agregar_parametro_m6(cmd_historia, "Registro Automático del Sistema")
                agregar_parametro_m6(cmd_historia, rcp_m6)
                agregar_parametro_m6(cmd_historia, num_linea_m6)
                agregar_parametro_m6(cmd_historia, type_m6)
                agregar_parametro_m6(cmd_historia, area_m6)
                agregar_parametro_m6(cmd_historia, id_disp_m6)
                cmd_historia.Execute()
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m6 & " - " & id_m6 & " num_part: " & num_part_m6 & " codigo: " & pr_m6 & " particion:" & code_m6 & " descrip: " & descr_m6)
            End Try
            ' The connection is closed and released on the normal path, whether or not the insert
            ' succeeded.
            If db_base Is Nothing = False Then
                If db_base.State > 0 Then
                    db_base.Close()
                End If
                db_base = Nothing
            End If
        Catch ex As Exception
            ' This handler catches date or time parse failures and exceptions from hist_cuenta or
            ' val_cuenta_id. It releases db_base and the function returns False.
            Err.Clear()
            If db_base Is Nothing = False Then
                If db_base.State > 0 Then
                    db_base.Close()
                End If
                db_base = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.6 - hist_dat_gps" & cuenta_mst_m6 & " - " & id_m6 & " num_part: " & num_part_m6 & " codigo: " & pr_m6 & " particion:" & code_m6 & " descrip: " & descr_m6)
        End Try
    End Function

    ''' <summary>
    ''' Builds the detail suffix for an alarm panel event. Only the first branch whose field is
    ''' above zero applies, in this order: user, RG, SDI, TIME, SKED, LEVEL, PH, ICF, PT. For
    ''' example, id 0, rg 2 and pi 5 give " - RG:2 - SDI:5". If an exception occurs, it is logged
    ''' and the function returns the text built so far.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m6 As String, ByVal num_part_m6 As Integer, ByVal id_bosh_m6 As Integer, ByVal level_bosh_m6 As Integer, ByVal value_bosh_m6 As Integer, ByVal ph_bosch_m6 As Integer, ByVal cf_bosch_m6 As Integer, ByVal rg_bosch_m6 As Integer, ByVal pi_bosch_m6 As Integer, ByVal ai_bosch_m6 As Integer, ByVal ti_bosch_m6 As Integer, ByVal pa_bosch_m6 As Integer, ByVal pt_bosch_m6 As Integer) As String
        Dim msj_bosch As String = ""
        Dim usr_bosch As New Recordset
        Try
            ' If a user row matches, the ID part with the user's name comes first. CRD is added
            ' whether or not the lookup matched, and TIME and SKED may follow. For example, id 7
            ' with no matching user and ti 3 gives " - CRD: 7 - TIME:3".
            If id_bosh_m6 > 0 Then
                usr_bosch.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m6 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If usr_bosch.EOF = False Then
                    msj_bosch &= " - ID: " & usr_bosch.Fields("nombre").Value.ToString & " - " & id_bosh_m6
                End If
                usr_bosch.Close()
                usr_bosch = Nothing
                msj_bosch &= " - CRD: " & id_bosh_m6
                If ti_bosch_m6 > 0 Then
                    msj_bosch &= " - TIME:" & ti_bosch_m6
                End If
                If ai_bosch_m6 > 0 Then
                    msj_bosch &= " - SKED:" & ai_bosch_m6
                End If
            ElseIf rg_bosch_m6 > 0 Then
                msj_bosch &= " - RG:" & rg_bosch_m6
                If pi_bosch_m6 > 0 Then
                    msj_bosch &= " - SDI:" & pi_bosch_m6
                End If
            ElseIf pi_bosch_m6 > 0 Then
                msj_bosch &= " - SDI:" & pi_bosch_m6
            ElseIf ti_bosch_m6 > 0 Then
                msj_bosch &= " - TIME:" & ti_bosch_m6
            ElseIf ai_bosch_m6 > 0 Then
                msj_bosch &= " - SKED:" & ai_bosch_m6
            ElseIf level_bosh_m6 > 0 Then
                msj_bosch &= " - LEVEL:" & level_bosh_m6
                ' VALUE wins over PATH: PATH is added only when the value is zero or below and pa
                ' is above zero.
                If value_bosh_m6 > 0 Then
                    msj_bosch &= " - VALUE:" & value_bosh_m6
                Else
                    If pa_bosch_m6 > 0 Then
                        msj_bosch &= " - PATH:" & pa_bosch_m6
                    End If
                End If
            ElseIf ph_bosch_m6 > 0 Then
                msj_bosch &= " - PH:" & ph_bosch_m6
            ElseIf cf_bosch_m6 > 0 Then
                msj_bosch &= " - ICF:" & cf_bosch_m6
            ElseIf pt_bosch_m6 > 0 Then
                msj_bosch &= " - PT:" & pt_bosch_m6
            End If
            Return msj_bosch
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - mensaje_bosch - " & cuenta_mst_m6)
            ' The recordset is closed only if it is still open. A failure in the user query
            ' happens before anything is appended, so that case returns "".
            If usr_bosch IsNot Nothing AndAlso usr_bosch.State > 0 Then usr_bosch.Close()
            Return msj_bosch
        End Try
    End Function
    ''' <summary>
    ''' Returns the id of a matching pop_up_cam row. It returns "0" when no camera row matches, when
    ''' no pop-up row exists afterwards, or when the camera query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m6(ByVal cuenta_m6 As String, ByVal us_zn_m6 As String) As String
        ' CInt runs before the Try, so a non-numeric zone throws to the caller. The resulting
        ' integer is placed into both queries as a number.
        Dim zn = CInt(us_zn_m6)
        verifica_camera_ip_m6 = "0"
        Try
            Dim vrf_directorio_ip As New Recordset
            Dim cmd_camara As New Command
            cmd_camara.ActiveConnection = dbs
            cmd_camara.CommandType = CommandTypeEnum.adCmdText
            ' Casting zona to a signed integer lets a stored "05" match zone 5.
            cmd_camara.CommandText = "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zn
            agregar_parametro_m6(cmd_camara, cuenta_m6)
            vrf_directorio_ip.Open(cmd_camara, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If vrf_directorio_ip.EOF = False Then
                Try
                    If IsDBNull(vrf_directorio_ip.Fields("vlc_player").Value) = False Then
                        ' A pop-up is queued only when vlc_player's text is exactly "True"; a null
                        ' or any other text skips the insert.
                        If vrf_directorio_ip.Fields("vlc_player").Value.ToString = "True" Then
                            Dim cmd_popup As New Command
                            cmd_popup.ActiveConnection = dbs
                            cmd_popup.CommandType = CommandTypeEnum.adCmdText
                            ' The INSERT ... SELECT with NOT EXISTS adds a row only when no
                            ' identical row is already present. It uses 18 placeholders, nine
                            ' values and nine comparisons.
                            cmd_popup.CommandText = "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1"
                            ' tmp_zone supplies the zone, so the stored zona is the cast integer
                            ' rather than the raw column text.
                            Dim campos_popup() As String = {"cuenta_mst", "direccion_IP", "chrome", "vlc_player", "usuario", "password", "grabador", "area", "tmp_zone"}
                            ' The nine camera values are appended twice in the same order. The
                            ' first pass fills the select list and the second fills the NOT EXISTS
                            ' comparisons.
                            For vuelta As Integer = 1 To 2
                                For Each campo As String In campos_popup
                                    agregar_parametro_m6(cmd_popup, vrf_directorio_ip.Fields(campo).Value.ToString)
                                Next
                            Next
                            cmd_popup.Execute()
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m6  - insert into    - " & ex.Message)
                End Try
                ' This lookup runs whether or not the insert happened or failed, so a pop-up row
                ' left by an earlier call is also returned.
                Dim vrf_popup_cam As New Recordset
                Try
                    Dim cmd_vrf_popup As New Command
                    cmd_vrf_popup.ActiveConnection = dbs
                    cmd_vrf_popup.CommandType = CommandTypeEnum.adCmdText
                    cmd_vrf_popup.CommandText = "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zn
                    agregar_parametro_m6(cmd_vrf_popup, cuenta_m6)
                    vrf_popup_cam.Open(cmd_vrf_popup, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If vrf_popup_cam.EOF = False Then
                        ' Only the first matching row's id is returned.
                        Dim vrf_popup_cam_str = vrf_popup_cam.Fields("id").Value.ToString
                        vrf_popup_cam.Close()
                        vrf_popup_cam = Nothing
                        vrf_directorio_ip.Close()
                        vrf_directorio_ip = Nothing
                        Return vrf_popup_cam_str
                    End If
                    If vrf_popup_cam Is Nothing = False Then
                        If vrf_popup_cam.State > 0 Then
                            vrf_popup_cam.Close()
                        End If
                        vrf_popup_cam = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m6  - select popupcam    - " & ex.Message)
                    If vrf_popup_cam Is Nothing = False Then
                        If vrf_popup_cam.State > 0 Then
                            vrf_popup_cam.Close()
                        End If
                        vrf_popup_cam = Nothing
                    End If
                End Try
            End If
            ' This point is reached when no camera row or no pop-up row matched, and the result
            ' stays "0".
            vrf_directorio_ip.Close()
            vrf_directorio_ip = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m6  - consulta    - " & ex.Message)
        End Try
    End Function

End Module
