Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.IO
Imports ADODB
Imports System.IO.Ports
Imports System.Threading
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Math
Imports System.Net.Sockets

Partial Module Module2_2
#Region "datos_gps"
    ''' <summary>
    ''' Turns a day/month/year string into year-month-day text by parsing it with the exact pattern
    ''' "dd/MM/yyyy". The invariant culture makes the slash a literal character. Input that does not
    ''' match this pattern exactly raises a FormatException to the caller.
    ''' </summary>
    Private Function fecha_format(fecha_m2 As String) As String
        Dim dm2 As Date
        Dim cma2 As String
        dm2 = Date.ParseExact(fecha_m2, "dd/MM/yyyy", CultureInfo.InvariantCulture)
        cma2 = dm2.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return cma2
    End Function
    ''''Comando SQL con parametros
    Private Function cmd_parametros_m2(cnx As ADODB.Connection, sql As String, ParamArray valores() As Object) As ADODB.Command
        ' Builds a text command whose "?" placeholders are filled by position from valores. Every
        ' value is sent as a wide-string input parameter, so the caller's value order must match
        ' the placeholder order in the SQL.
        Dim cmd As ADODB.Command = New ADODB.Command
        Dim txt As String
        cmd.ActiveConnection = cnx
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull are both sent as an empty string, never as a database null.
            If valor Is Nothing OrElse IsDBNull(valor) Then
                txt = ""
            Else
                txt = CStr(valor)
            End If
            ' The size is the text length with a floor of 1. For example, "ABC" gets size 3 and an
            ' empty value gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, txt.Length), txt))
        Next
        Return cmd
    End Function
    ''' <summary>
    ''' Writes one GPS event into the historia table. It unpacks the input array, formats the event
    ''' date and time, and registers the account. It then makes sure the hst_gps schema exists and
    ''' loads it into com. Finally it creates or extends the table and inserts the row. Every
    ''' failure is logged with the event's account, partition and code, and none is raised to the
    ''' caller.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m2() As Object) As Boolean
        Dim cta_gps_m2 As Object
        Dim tda_gps_m2 As Object
        Dim tdd_gps_m2 As Object
        Dim tdc_gps_m2 As Object
        Dim hora_gps_m2 As Object
        Dim fecha_gps_m2 As Object
        Dim nombre_bus_m2 As Object
        Dim tipo_bus_m2 As Object
        Dim cdigo_gps_m2 As Object
        Dim npadre_gps_m2 As Object
        Dim tipo_mon_m2 As Object
        Dim prioridad_m2 As Object
        Dim latitud_m2 As Object
        Dim longitud_m2 As Object
        Dim opr_m2 As Object
        Dim srt_fecha_d_m2 As String
        Dim srt_hora_d_m2 As String
        Dim com As ADODB.Connection = New ADODB.Connection                                          'declaro objeto de conexion

        ' The array must hold at least 15 elements (indexes 0 to 14). The positions are fixed and
        ' do not follow field order; for example, the code is at index 14 and the latitude at
        ' index 6.
        cta_gps_m2 = array_hist_dat_gps_m2(0)
        tda_gps_m2 = array_hist_dat_gps_m2(8)
        tdd_gps_m2 = array_hist_dat_gps_m2(1)
        tdc_gps_m2 = array_hist_dat_gps_m2(3)
        hora_gps_m2 = array_hist_dat_gps_m2(4)
        fecha_gps_m2 = array_hist_dat_gps_m2(5)
        nombre_bus_m2 = array_hist_dat_gps_m2(10)
        tipo_bus_m2 = array_hist_dat_gps_m2(9)
        cdigo_gps_m2 = array_hist_dat_gps_m2(14)
        npadre_gps_m2 = array_hist_dat_gps_m2(2)
        tipo_mon_m2 = array_hist_dat_gps_m2(13)
        prioridad_m2 = array_hist_dat_gps_m2(11)
        latitud_m2 = array_hist_dat_gps_m2(6)
        longitud_m2 = array_hist_dat_gps_m2(7)
        opr_m2 = array_hist_dat_gps_m2(12)
        Try   '''Verifica cuenta, crea si no existe
            '------------------------------------------------
            ''''Preparando datos'''
            '------------------------------------------------
            srt_fecha_d_m2 = fecha_format(fecha_gps_m2)
            ' The time is parsed with the current culture and rewritten as 24-hour text. For example,
            ' "3:07:09 PM" becomes "15:07:09" where that form parses.
            srt_hora_d_m2 = Format(DateTime.Parse(hora_gps_m2), "HH:mm:ss")
            hist_cuenta(srt_fecha_d_m2, srt_hora_d_m2, cta_gps_m2, npadre_gps_m2, tdc_gps_m2, tdd_gps_m2, tda_gps_m2, tipo_bus_m2, nombre_bus_m2)
            ' From here on, cta_gps_m2 holds the value returned by val_cuenta_id. Both the
            ' inserted row and the log messages use that value, not the raw array entry.
            cta_gps_m2 = val_cuenta_id(cta_gps_m2)
            Dim dxdb As String = "hst_gps"
            Dim rs As ADODB.Recordset
            ' The loop only leaves through Exit Do, which is reached after the schema check and
            ' load finish without raising. Any exception reconnects base_ver and tries again.
            Do
                rs = New ADODB.Recordset
                Try
                    ' The schema name is looked up in schemata on the shared base_ver connection.
                    rs.Open("select schema_name from schemata WHERE schema_name = '" & dxdb & "'", Module1.base_ver)
                    If rs.EOF Then
                        ' AndAlso means carga_db runs only when crear_basdat returns True. The
                        ' empty body means both results are otherwise ignored.
                        If crear_basdat(base_ver, dxdb) AndAlso carga_db(com, dxdb) Then
                        End If
                    Else
                        ' The later Execute calls on com rely on this step having loaded the
                        ' hst_gps schema into it.
                        carga_db(com, dxdb)
                    End If
                    rs.Close()
                    rs = Nothing
                    Exit Do ''''Salir del ciclo
                Catch ex As Exception
                    Err.Clear()
                    If Not rs Is Nothing Then
                        ' An open recordset is closed; one that is already closed is released
                        ' instead.
                        If rs.State > 0 Then
                            rs.Close()
                        Else
                            rs = Nothing
                        End If
                    End If
                    If Not (base_ver Is Nothing) Then       '''''verificar si esta cerrado, no esta cerrado que siga hasta el close
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing              ''''si esta cerrado finalize el objeto
                        End If
                    End If

                    base_datver()        '''''''Caso especial manejado por watchtime como no hay salida el ciclo continua hasta volver a conectarse o hasta que el padre lo cierre.
                End Try
            Loop
            Try
                ' The table is created only if it is absent. A failure here is logged but does not
                ' stop the ALTER and INSERT steps that follow.
                com.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch exf As Exception
                Err.Clear()
                errors_log(exf.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Crear tabla -  " & cta_gps_m2 & " - " & npadre_gps_m2 & " num_part: " & tdd_gps_m2 & " codigo: " & tda_gps_m2 & " particion:" & tdc_gps_m2 & " descrip: " & nombre_bus_m2)
            End Try
            Try
                ' These statements bring an existing historia table that lacks the column in line
                ' with the layout above. When the column is already present the statement raises,
                ' and the empty Catch ignores it.
                com.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ez As Exception
            End Try
            Try
                com.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch et As Exception
            End Try
            Try
                com.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch eu As Exception
            End Try
            Try
                ' The 18 values bind by position to the column list, so the two lists must stay in
                ' the same order. The fecha and hora columns take the module's fecha_mon and
                ' hora_mon values. The event's own formatted date and time go to fecha_d and
                ' hora_d, and opr always gets the fixed system-record text.
                cmd_parametros_m2(com, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cta_gps_m2, fecha_mon, prioridad_m2, hora_mon, npadre_gps_m2, tdc_gps_m2, tipo_bus_m2, tda_gps_m2, nombre_bus_m2, tdd_gps_m2, srt_hora_d_m2, srt_fecha_d_m2, "Registro Automático del Sistema", opr_m2, tipo_mon_m2, latitud_m2, longitud_m2, cdigo_gps_m2).Execute(, , ADODB.CommandTypeEnum.adCmdText)
                hist_dat_gps = True
            Catch exyz As Exception
                Err.Clear()
                errors_log(exyz.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Salvar Registro -  " & cta_gps_m2 & " - " & npadre_gps_m2 & " num_part: " & tdd_gps_m2 & " codigo: " & tda_gps_m2 & " particion:" & tdc_gps_m2 & " descrip: " & nombre_bus_m2)
            End Try
            ' This is the normal path: the connection is closed and released once the insert has
            ' been tried.
            If Not (com Is Nothing) Then
                If com.State > 0 Then
                    com.Close()
                End If
                com = Nothing
            End If
        Catch ex As Exception
            ' This catches failures from hist_cuenta, val_cuenta_id or the table steps that are
            ' not handled inside. It closes com, then logs the event fields.
            Err.Clear()
            If Not (com Is Nothing) Then
                If com.State > 0 Then
                    com.Close()
                End If
            End If
            com = Nothing
            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & cta_gps_m2 & " - " & npadre_gps_m2 & " num_part: " & tdd_gps_m2 & " codigo: " & tda_gps_m2 & " particion:" & tdc_gps_m2 & " descrip: " & nombre_bus_m2)
        End Try
    End Function
#End Region
#Region "Funciones Monitor NOCC"

    ''' <summary>
    ''' Builds a detail suffix from alarm panel fields, with each piece prefixed by " - ". Only the
    ''' first matching branch of the If chain contributes, checked in the order shown. For example,
    ''' with id 0, rg 2 and pi 5 the result is " - RG:2 - SDI:5". When every value is 0 or negative
    ''' the result is an empty string; on an exception it is logged and the text so far returned.
    ''' </summary>
    Private Function mensaje_bosch(cuenta_mst_m2 As String, num_part_m2 As Integer, id_bosh_m2 As Integer, level_bosh_m2 As Integer, value_bosh_m2 As Integer, ph_bosch_m2 As Integer, cf_bosch_m2 As Integer, rg_bosch_m2 As Integer, pi_bosch_m2 As Integer, ai_bosch_m2 As Integer, ti_bosch_m2 As Integer, pa_bosch_m2 As Integer, pt_bosch_m2 As Integer) As String '''''' pt_bosch_m2 variante modelo
        Dim sq_bosch_m2 As String = ""
        Dim rs_id As ADODB.Recordset
        Try
            If id_bosh_m2 > 0 Then
                rs_id = New ADODB.Recordset
                ' The id is matched as quoted text against usr in usuarios on the dbs connection.
                rs_id.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m2 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_id.EOF Then
                    ' This name part is added only when a user row is found. The CRD part below is
                    ' added whether or not the user exists. For example, id 12 with ti 30 gives "
                    ' - ID: <nombre> - 12 - CRD: 12 - TIME:30".
                    sq_bosch_m2 = sq_bosch_m2 & " - ID: " & rs_id.Fields("nombre").Value.ToString & " - " & id_bosh_m2
                End If
                rs_id.Close()
                rs_id = Nothing
                sq_bosch_m2 = sq_bosch_m2 & " - CRD: " & id_bosh_m2
                If ti_bosch_m2 > 0 Then
                    sq_bosch_m2 = sq_bosch_m2 & " - TIME:" & ti_bosch_m2
                End If
                If ai_bosch_m2 > 0 Then
                    sq_bosch_m2 = sq_bosch_m2 & " - SKED:" & ai_bosch_m2
                End If
            ElseIf rg_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - RG:" & rg_bosch_m2
                If pi_bosch_m2 > 0 Then
                    sq_bosch_m2 = sq_bosch_m2 & " - SDI:" & pi_bosch_m2
                End If
            ElseIf pi_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - SDI:" & pi_bosch_m2
            ElseIf ti_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - TIME:" & ti_bosch_m2
            ElseIf ai_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - SKED:" & ai_bosch_m2
            ElseIf level_bosh_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - LEVEL:" & level_bosh_m2
                ' Inside the level branch, VALUE takes precedence, and PATH is shown only when
                ' value_bosh_m2 is not positive.
                If value_bosh_m2 > 0 Then
                    sq_bosch_m2 = sq_bosch_m2 & " - VALUE:" & value_bosh_m2
                ElseIf pa_bosch_m2 > 0 Then
                    sq_bosch_m2 = sq_bosch_m2 & " - PATH:" & pa_bosch_m2
                End If
            ElseIf ph_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - PH:" & ph_bosch_m2
            ElseIf cf_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - ICF:" & cf_bosch_m2
            ElseIf pt_bosch_m2 > 0 Then
                sq_bosch_m2 = sq_bosch_m2 & " - PT:" & pt_bosch_m2
            End If
            Return sq_bosch_m2
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - mensaje_bosch - " & cuenta_mst_m2)
            If rs_id IsNot Nothing AndAlso rs_id.State > 0 Then rs_id.Close()
            Return sq_bosch_m2
        End Try
    End Function
    ''' <summary>
    ''' Looks up the camera configured for an account and zone. If its vlc_player flag is "True", it
    ''' queues a pop-up row in pop_up_cam. It then returns the id of the pop_up_cam row for that
    ''' account and zone, or "0" when none is found or a query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m2(cuenta_m2 As String, us_zn_m2 As String) As String
        Dim zona_tmp_m1 As Integer
        Dim rs_info As ADODB.Recordset
        Dim rs_lopd As ADODB.Recordset
        ' us_zn_m2 must be numeric, because this conversion runs before the Try. Zones are
        ' compared as integers on both sides, so "07" matches a stored "7".
        zona_tmp_m1 = CInt(us_zn_m2)
        ' "0" is the result unless a pop_up_cam id is found below.
        verifica_camera_ip_m2 = "0"
        Try
            rs_info = New ADODB.Recordset
            ' The account is bound as a parameter, while the already-converted integer zone is
            ' placed directly into the SQL text.
            rs_info.Open(cmd_parametros_m2(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zona_tmp_m1, cuenta_m2), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_info.EOF Then
                Try
                    If Not IsDBNull(rs_info.Fields("vlc_player").Value) Then
                        ' The flag must read exactly "True" as text for a pop-up to be queued.
                        If rs_info.Fields("vlc_player").Value.ToString = "True" Then
                            ' This is an INSERT ... SELECT guarded by NOT EXISTS. The nine values
                            ' appear twice: once as the row to insert and once in the duplicate
                            ' check. A repeated alarm for the same camera therefore adds no second
                            ' queue row. The zone is stored as the normalised integer text.
                            cmd_parametros_m2(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1",
                                rs_info.Fields("cuenta_mst").Value.ToString, rs_info.Fields("direccion_IP").Value.ToString, rs_info.Fields("chrome").Value.ToString, rs_info.Fields("vlc_player").Value.ToString, rs_info.Fields("usuario").Value.ToString, rs_info.Fields("password").Value.ToString, rs_info.Fields("grabador").Value.ToString, rs_info.Fields("area").Value.ToString, rs_info.Fields("tmp_zone").Value.ToString,
                                rs_info.Fields("cuenta_mst").Value.ToString, rs_info.Fields("direccion_IP").Value.ToString, rs_info.Fields("chrome").Value.ToString, rs_info.Fields("vlc_player").Value.ToString, rs_info.Fields("usuario").Value.ToString, rs_info.Fields("password").Value.ToString, rs_info.Fields("grabador").Value.ToString, rs_info.Fields("area").Value.ToString, rs_info.Fields("tmp_zone").Value.ToString).Execute()
                        End If
                    End If
                Catch ec As Exception
                    Err.Clear()
                    ' A failed insert is only logged, and the id lookup below still runs.
                    eventlog_control.WriteEntry("verifica camera ip m2  - insert into    - " & ec.Message)
                End Try
                ' The lookup runs even when no row was queued just now, so an earlier queued row
                ' for the zone is still returned.
                rs_lopd = New ADODB.Recordset
                Try
                    rs_lopd.Open(cmd_parametros_m2(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and  CAST(zona AS SIGNED) = " & zona_tmp_m1, cuenta_m2), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_lopd.EOF Then
                        ' Only the first matching row's id is returned.
                        verifica_camera_ip_m2 = rs_lopd.Fields("id").Value.ToString
                        rs_lopd.Close()
                        rs_lopd = Nothing
                        rs_info.Close()
                        rs_info = Nothing
                        Exit Function
                    Else
                        If Not rs_lopd Is Nothing Then
                            If rs_lopd.State > 0 Then
                                rs_lopd.Close()
                            End If
                            rs_lopd = Nothing
                        End If
                    End If
                Catch exd As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m2  - select popupcam    - " & exd.Message)
                    If Not rs_lopd Is Nothing Then
                        If rs_lopd.State > 0 Then
                            rs_lopd.Close()
                        End If
                        rs_lopd = Nothing
                    End If
                End Try
            End If
            ' This is reached when no camera row exists, or when no pop_up_cam row matched the
            ' zone.
            rs_info.Close()
            rs_info = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m2  - consulta    - " & ex.Message)
        End Try
    End Function
#End Region
End Module
