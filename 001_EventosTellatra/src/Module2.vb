Imports ADODB
Partial Module Module2
    ''' <summary>
    ''' Reorders a day/month/year string into year-month-day using the invariant culture, so the
    ''' result does not depend on the service's regional settings. The input must match "dd/MM/yyyy"
    ''' exactly, two-digit day and month included, or ParseExact throws and the caller's outer Try
    ''' logs the error.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m0 As String) As String
        Return DateTime.ParseExact(fecha_m0, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Every value goes to ADO as Unicode text. Concatenating with "" turns Nothing into an empty
    ''' string. Parameters are unnamed, so they bind to the "?" placeholders strictly in the order
    ''' they are appended.
    ''' </summary>
    Private Sub param_sql(ByVal cmd_m0 As ADODB.Command, ByVal valor_m0 As Object)
        Dim valor_txt As String = "" & valor_m0
        ' The declared size is kept at 1 or more, so an empty value still gives a variable-length
        ' parameter with a positive size.
        cmd_m0.Parameters.Append(cmd_m0.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, valor_txt.Length), valor_txt))
    End Sub
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m0() As Object) As Boolean
        ' The caller must fill positions 0 to 14 in exactly this order. Each slot is read only by
        ' its index, and a shifted array would store values in the wrong columns.
        Dim cta_event = array_hist_dat_gps_m0(0)
        Dim num_part = array_hist_dat_gps_m0(1)
        Dim nm_event2 = array_hist_dat_gps_m0(2)
        Dim particion = array_hist_dat_gps_m0(3)
        Dim hora_d = array_hist_dat_gps_m0(4)
        Dim fecha_d = array_hist_dat_gps_m0(5)
        Dim latitud = array_hist_dat_gps_m0(6)
        Dim longitud = array_hist_dat_gps_m0(7)
        Dim codigo = array_hist_dat_gps_m0(8)
        Dim tipo = array_hist_dat_gps_m0(9)
        Dim descripcion = array_hist_dat_gps_m0(10)
        Dim prioridad = array_hist_dat_gps_m0(11)
        Dim receptor = array_hist_dat_gps_m0(12)
        Dim linea = array_hist_dat_gps_m0(13)
        Dim id_disp_mysql = array_hist_dat_gps_m0(14)
        Dim nm_fecha As String
        Dim nm_hora As String
        Dim dbs As New ADODB.Connection
        Try
            nm_fecha = fecha_format(fecha_d)
            ' The time of day is parsed with the current culture and rewritten in 24-hour form, to
            ' match the TIME column hora_d.
            nm_hora = Format(DateTime.Parse(hora_d), "HH:mm:ss")
            ' hist_cuenta gets the account as it arrived. Only after this call is cta_event
            ' replaced by the result of val_cuenta_id, and that result is what the insert and the
            ' error logs below use.
            Call hist_cuenta(nm_fecha, nm_hora, cta_event, nm_event2, particion, num_part, codigo, tipo, descripcion)
            cta_event = val_cuenta_id(cta_event)
            Dim db_namdb As String = "hst_gps"
            ' The loop repeats until the existence check of hst_gps on base_ver ends without an
            ' exception. A missing schema is created with crear_basdat before dbs is opened on it
            ' with carga_db. After a failure, the recordset and base_ver are closed and
            ' base_datver is called before the next attempt.
            Do
                Dim dbs_base As New ADODB.Recordset
                Try
                    dbs_base.Open("select schema_name from schemata WHERE schema_name = '" & db_namdb & "'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
                    If dbs_base.EOF = True Then
                        If crear_basdat(base_ver, db_namdb) = True Then
                            If carga_db(dbs, db_namdb) = True Then
                            End If
                        End If
                    Else
                        Call carga_db(dbs, db_namdb)
                    End If
                    dbs_base.Close()
                    dbs_base = Nothing
                    Exit Do
                Catch ex As Exception
                    Err.Clear()
                    If Not dbs_base Is Nothing Then
                        If dbs_base.State > 0 Then
                            dbs_base.Close()
                        Else
                            dbs_base = Nothing
                        End If
                    End If
                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    Call base_datver()
                End Try
            Loop
            Try
                ' A failure here is logged, but the method goes on and still tries the insert.
                dbs.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ez As Exception
                Err.Clear()
                errors_log(ez.Message, "Servicio Eventos - Module2.0 - Hist_dat_gps - Crear tabla -  " & cta_event & " - " & nm_event2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            Try
                ' These ALTERs add columns that tables created before them may lack. Where a
                ' column already exists, MySQL rejects the statement and the empty Catch discards
                ' the error, so each call can safely repeat them.
                dbs.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ez As Exception
            End Try
            Try
                dbs.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ez As Exception
            End Try
            Try
                dbs.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ez As Exception
            End Try
            Try
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = dbs
                ' The 18 param_sql calls below must follow this column list one for one. fecha and
                ' hora take the module-level fecha_mon and hora_mon. fecha_d and hora_d take the
                ' event's own reformatted date and time. opr is always the fixed automatic-record
                ' text.
                cmd_hist.CommandText = "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                param_sql(cmd_hist, cta_event)
                param_sql(cmd_hist, fecha_mon)
                param_sql(cmd_hist, prioridad)
                param_sql(cmd_hist, hora_mon)
                param_sql(cmd_hist, nm_event2)
                param_sql(cmd_hist, particion)
                param_sql(cmd_hist, tipo)
                param_sql(cmd_hist, codigo)
                param_sql(cmd_hist, descripcion)
                param_sql(cmd_hist, num_part)
                param_sql(cmd_hist, nm_hora)
                param_sql(cmd_hist, nm_fecha)
                param_sql(cmd_hist, "Registro Automático del Sistema")
                param_sql(cmd_hist, receptor)
                param_sql(cmd_hist, linea)
                param_sql(cmd_hist, latitud)
                param_sql(cmd_hist, longitud)
                param_sql(cmd_hist, id_disp_mysql)
                ' ADO sends the text as a plain SQL statement and does not try to resolve it as
                ' a table or procedure name.
                cmd_hist.Execute(, , ADODB.CommandTypeEnum.adCmdText)
                hist_dat_gps = True
            Catch ez As Exception
                Err.Clear()
                errors_log(ez.Message, "Servicio Eventos - Module2.0 - Hist_dat_gps - Salvar Registro -  " & cta_event & " - " & nm_event2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            ' dbs is local to each call and is closed here on the normal path. The outer Catch
            ' does the same on the error path, so no call leaves it open.
            If Not dbs Is Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                End If
                dbs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If Not dbs Is Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                End If
                dbs = Nothing
            End If
            ' Errors outside the inner Trys end up here, such as a date that fecha_format or
            ' DateTime.Parse cannot read, or a failure in hist_cuenta or val_cuenta_id.
            errors_log(ex.Message, "Servidor - Module2.0 - hist_dat_gps" & cta_event & " - " & nm_event2 & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Function
    ''' <summary>
    ''' Builds a suffix, with each part starting with " - ", for appending to an event's
    ''' description. It uses the module-level dbs connection, not the local one in hist_dat_gps. A
    ''' positive id wins outright. Otherwise only the first positive field in the order rg, pi, ti,
    ''' ai, level, ph, cf, pt is reported. For example, id 0, rg 2 and pi 5 give " - RG:2 - SDI:5".
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m0 As String, ByVal num_part_m0 As Integer,
                                   ByVal id_bosh_m0 As Integer, ByVal level_bosh_m0 As Integer, ByVal value_bosh_m0 As Integer, ByVal ph_bosch_m0 As Integer,
                                   ByVal cf_bosch_m0 As Integer, ByVal rg_bosch_m0 As Integer, ByVal pi_bosch_m0 As Integer, ByVal ai_bosch_m0 As Integer, ByVal ti_bosch_m0 As Integer, ByVal pa_bosch_m0 As Integer, ByVal pt_bosch_m0 As Integer) As String
        Dim str_bosk_txt = ""
        Dim dbs_o = New ADODB.Recordset
        Try
            If id_bosh_m0 > 0 Then
                ' When usuarios has a row for this id, its name is added before the card number.
                ' For id 7, a user found there gives " - ID: <name> - 7 - CRD: 7". With no user,
                ' the text is just " - CRD: 7".
                dbs_o.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m0 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If dbs_o.EOF = False Then
                    str_bosk_txt = str_bosk_txt & " - ID: " & dbs_o.Fields("nombre").Value.ToString & " - " & id_bosh_m0
                End If
                dbs_o.Close()
                dbs_o = Nothing
                str_bosk_txt = str_bosk_txt & " - CRD: " & id_bosh_m0
                If ti_bosch_m0 > 0 Then
                    str_bosk_txt = str_bosk_txt & " - TIME:" & ti_bosch_m0
                End If
                If ai_bosch_m0 > 0 Then
                    str_bosk_txt = str_bosk_txt & " - SKED:" & ai_bosch_m0
                End If

            ElseIf rg_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - RG:" & rg_bosch_m0
                If pi_bosch_m0 > 0 Then
                    str_bosk_txt = str_bosk_txt & " - SDI:" & pi_bosch_m0
                End If

            ElseIf pi_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - SDI:" & pi_bosch_m0
            ElseIf ti_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - TIME:" & ti_bosch_m0
            ElseIf ai_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - SKED:" & ai_bosch_m0
            ElseIf level_bosh_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - LEVEL:" & level_bosh_m0
                ' With a level, VALUE takes precedence over PATH, and at most one of them is
                ' added.
                If value_bosh_m0 > 0 Then
                    str_bosk_txt = str_bosk_txt & " - VALUE:" & value_bosh_m0
                ElseIf pa_bosch_m0 > 0 Then
                    str_bosk_txt = str_bosk_txt & " - PATH:" & pa_bosch_m0
                End If
            ElseIf ph_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - PH:" & ph_bosch_m0
            ElseIf cf_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - ICF:" & cf_bosch_m0
            ElseIf pt_bosch_m0 > 0 Then
                str_bosk_txt = str_bosk_txt & " - PT:" & pt_bosch_m0
            End If
            Return str_bosk_txt
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - mensaje_bosch - " & cuenta_mst_m0)
            If dbs_o IsNot Nothing AndAlso dbs_o.State > 0 Then dbs_o.Close()
            Return str_bosk_txt
        End Try
    End Function
#Region "Modulo SOS"
    ''' <summary>
    ''' Returns the id of a queued pop_up_cam row for the account and zone, or "0" when there is no
    ''' camera, no queued row, or a query fails. The zone is converted to Integer before the Try, so
    ''' a non-numeric us_zn_m0 raises to the caller.
    ''' </summary>
    Private Function verifica_camera_ip(cuenta_m0 As String, us_zn_m0 As String) As String
        Dim us_zn As Integer = us_zn_m0
        verifica_camera_ip = "0"
        Dim dbs_sos As ADODB.Recordset
        Try
            dbs_sos = New ADODB.Recordset
            Dim cmd_sos As New ADODB.Command
            cmd_sos.ActiveConnection = dbs
            ' Both sides compare as numbers through CAST(zona AS SIGNED). A stored zona of "007"
            ' matches a us_zn_m0 of "7". Only the first matching camera row is read.
            cmd_sos.CommandText = "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn
            param_sql(cmd_sos, cuenta_m0)
            dbs_sos.Open(cmd_sos, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If dbs_sos.EOF = False Then
                Try
                    If Not IsDBNull(dbs_sos.Fields("vlc_player").Value) Then
                        ' A row is queued only when vlc_player reads as the text "True". Any other
                        ' value skips the insert, but the lookup below still runs.
                        If dbs_sos.Fields("vlc_player").Value.ToString = "True" Then
                            Dim cmd_cam As New ADODB.Command
                            cmd_cam.ActiveConnection = dbs
                            ' The derived table supplies one row of nine values, and NOT EXISTS
                            ' drops it when pop_up_cam already holds the same nine values.
                            ' Repeated alarms for one camera therefore queue it only once.
                            cmd_cam.CommandText = "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1"
                            Dim campos_cam() As String = {"cuenta_mst", "direccion_IP", "chrome", "vlc_player", "usuario", "password", "grabador", "area", "tmp_zone"}
                            ' The nine fields are appended twice in the same order. The first pass
                            ' fills the select list and the second fills the NOT EXISTS
                            ' conditions, making 18 parameters in all. The zone is taken from
                            ' tmp_zone, so the queued zona is the numeric form.
                            For pasada As Integer = 1 To 2
                                For Each campo_cam As String In campos_cam
                                    param_sql(cmd_cam, dbs_sos.Fields(campo_cam).Value.ToString)
                                Next
                            Next
                            cmd_cam.Execute()
                        End If
                    End If
                Catch ex As Exception
                    ' A failed insert is only logged, and the method still goes on to look up an
                    ' existing queued pop-up.
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m0  - insert into    - " & ex.Message)
                End Try
                Dim dbs_sos_zn As New ADODB.Recordset
                Try
                    Dim cmd_zn As New ADODB.Command
                    cmd_zn.ActiveConnection = dbs
                    cmd_zn.CommandText = "Select cuenta_mst, CAST(zona AS SIGNED) as tmp_zone, id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn
                    param_sql(cmd_zn, cuenta_m0)
                    dbs_sos_zn.Open(cmd_zn, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If dbs_sos_zn.EOF = False Then
                        ' Only the id of the first matching pop_up_cam row is returned, even when
                        ' the account and zone have several.
                        Dim id_m0 As String = dbs_sos_zn.Fields("id").Value.ToString
                        If Not dbs_sos_zn Is Nothing Then
                            If dbs_sos_zn.State > 0 Then
                                dbs_sos_zn.Close()
                            End If
                            dbs_sos_zn = Nothing
                        End If
                        dbs_sos.Close()
                        dbs_sos = Nothing
                        Return id_m0
                    End If
                    If Not dbs_sos_zn Is Nothing Then
                        If dbs_sos_zn.State > 0 Then
                            dbs_sos_zn.Close()
                        End If
                        dbs_sos_zn = Nothing
                    End If
                    dbs_sos.Close()
                    dbs_sos = Nothing
                    Return "0"
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m0  - verifica_camera_ip    - " & ex.Message)
                    If Not dbs_sos_zn Is Nothing Then
                        If dbs_sos_zn.State > 0 Then
                            dbs_sos_zn.Close()
                        End If
                        dbs_sos_zn = Nothing
                    End If
                End Try
            End If
            ' This point is reached when there is no camera row for the zone, or after the inner
            ' lookup failed and was logged. Both cases return "0".
            dbs_sos.Close()
            dbs_sos = Nothing
            Return "0"
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m0  - consulta    - " & ex.Message)
            Return "0"
        End Try
    End Function
#End Region
End Module
