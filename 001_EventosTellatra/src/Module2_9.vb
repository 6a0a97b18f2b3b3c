Imports System.Globalization

Partial Module Module2_9
    ''' <summary>
    ''' Turns a day-first date into ISO order, for example the text "dd/MM/yyyy" becomes
    ''' "yyyy-MM-dd". Both the parse and the output use the invariant culture, so the server's
    ''' regional settings never change the result.
    ''' </summary>
    Private Function fecha_format(fecha_m9 As String) As String
        Dim date_iso As String
        date_iso = DateTime.ParseExact(fecha_m9, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return date_iso
    End Function

    ''' <summary>
    ''' Builds a text command whose ? placeholders are filled in order from valores. The caller
    ''' executes it or opens a recordset on it.
    ''' </summary>
    Private Function comando_param_m9(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        ' Every value is bound as an input adVarChar. Nothing and DBNull become an empty string,
        ' not NULL, and other values go through CStr, so the number 7 is sent as the text "7".
        For Each valor As Object In valores
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            ' The declared size is the text length but never less than 1, so "abc" gets size 3 and
            ' an empty string gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m9() As Object) As Boolean
        ' The array layout is fixed by position, 0 to 14. An array with fewer than 15 elements
        ' throws here, before any Try, and the exception reaches the caller.
        Dim cuenta_mst_m9 As Object = array_hist_dat_gps_m9(0)
        Dim num_part_m9 As Object = array_hist_dat_gps_m9(1)
        Dim nombre_m9 As Object = array_hist_dat_gps_m9(2)
        Dim particion_m9 As Object = array_hist_dat_gps_m9(3)
        Dim hora_m9 As Object = array_hist_dat_gps_m9(4)
        Dim fecha_m9h As Object = array_hist_dat_gps_m9(5)
        Dim latitud_m9 As Object = array_hist_dat_gps_m9(6)
        Dim longitud_m9 As Object = array_hist_dat_gps_m9(7)
        Dim codigo_m9 As Object = array_hist_dat_gps_m9(8)
        Dim tipo_m9 As Object = array_hist_dat_gps_m9(9)
        Dim descrip_m9 As Object = array_hist_dat_gps_m9(10)
        Dim prioridad_m9 As Object = array_hist_dat_gps_m9(11)
        Dim receptor_m9 As Object = array_hist_dat_gps_m9(12)
        Dim linea_m9 As Object = array_hist_dat_gps_m9(13)
        Dim id_disp_m9 As Object = array_hist_dat_gps_m9(14)
        Dim fecha_disp_m9 As String
        Dim hora_disp_m9 As String
        Dim conn As New ADODB.Connection
        Dim rset As ADODB.Recordset, tablename As String
        Try
            fecha_disp_m9 = fecha_format(fecha_m9h)
            hora_disp_m9 = Format(DateTime.Parse(hora_m9), "HH:mm:ss")
            ' hist_cuenta gets the account value as it came in. After the next line, the insert
            ' and every log message use the value returned by val_cuenta_id instead.
            hist_cuenta(fecha_disp_m9, hora_disp_m9, cuenta_mst_m9, nombre_m9, particion_m9, num_part_m9, codigo_m9, tipo_m9, descrip_m9)
            cuenta_mst_m9 = val_cuenta_id(cuenta_mst_m9)
            tablename = "hst_gps"
            ' The only way out of this loop is Exit Do after a pass with no exception. There is no
            ' retry counter, so every failure closes the recordset and base_ver, calls base_datver
            ' and checks again.
            Do
                rset = New ADODB.Recordset
                Try
                    ' A row back from schemata means the hst_gps schema exists, so only carga_db
                    ' runs. EOF sends the code to crear_basdat first. The result of carga_db is
                    ' not checked in either branch.
                    rset.Open("select schema_name from schemata WHERE schema_name = '" & tablename & "'", base_ver)
                    If rset.EOF Then
                        If crear_basdat(base_ver, tablename) Then
                            If carga_db(conn, tablename) Then
                            End If
                        End If
                    Else
                        carga_db(conn, tablename)
                    End If
                    rset.Close()
                    rset = Nothing
                    Exit Do
                Catch ex As Exception
                    Err.Clear()
                    If (rset IsNot Nothing) Then
                        ' An open recordset or connection is closed and keeps its reference, while
                        ' a closed one is set to Nothing. A new recordset is made on the next pass
                        ' either way.
                        If rset.State > 0 Then rset.Close() Else rset = Nothing
                    End If
                    If (base_ver IsNot Nothing) Then
                        If base_ver.State > 0 Then base_ver.Close() Else base_ver = Nothing
                    End If
                    base_datver()
                End Try
            Loop
            Try 'CAMPOS RELACION CON EL DISPOSITIVO
                ' This creates historia with every column the insert below needs. If it fails, the
                ' error is logged and the method still tries the ALTERs and the insert.
                conn.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m9 & " - " & nombre_m9 & " num_part: " & num_part_m9 & " codigo: " & codigo_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
            End Try

            ' These three ALTERs add receptor, linea and id_disp to historia tables that lack
            ' them. Where a column already exists, MySQL raises an error, and the empty Catch
            ' ignores it.
            Try 'CAMPOS RELACION CON EL DISPOSITIVO
                conn.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            Try 'CAMPOS RELACION CON EL DISPOSITIVO
                conn.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            Try 'CAMPOS RELACION CON EL DISPOSITIVO
                conn.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try

            Try
                ' The 18 placeholders match the 18 values in order. fecha and hora take fecha_mon
                ' and hora_mon, not values from the array. fecha_d and hora_d take the device's
                ' converted date and time. opr is always the fixed system text, and comentario and
                ' consola stay NULL.
                comando_param_m9(conn, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_mst_m9, fecha_mon, prioridad_m9, hora_mon, nombre_m9, particion_m9, tipo_m9, codigo_m9, descrip_m9, num_part_m9, hora_disp_m9, fecha_disp_m9, "Registro Automático del Sistema", receptor_m9, linea_m9, latitud_m9, longitud_m9, id_disp_m9).Execute()
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m9 & " - " & nombre_m9 & " num_part: " & num_part_m9 & " codigo: " & codigo_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
            End Try
            ' This closes the connection on the normal path. The outer Catch does the same cleanup
            ' when an earlier step throws.
            If (conn IsNot Nothing) Then
                If conn.State > 0 Then conn.Close()
                conn = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If (conn IsNot Nothing) Then
                If conn.State > 0 Then conn.Close()
                conn = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.9 - hist_dat_gps" & cuenta_mst_m9 & " - " & nombre_m9 & " num_part: " & num_part_m9 & " codigo: " & codigo_m9 & " particion:" & particion_m9 & " descrip: " & descrip_m9)
        End Try
    End Function

    ''' <summary>
    ''' Builds a suffix of " - KEY:value" parts from the Bosch event fields, where any value of zero
    ''' or less counts as absent. A positive card id takes priority and returns early. Otherwise the
    ''' first positive field in the order RG, SDI, TIME, SKED, LEVEL, PH, ICF, PT is chosen. Only RG
    ''' adds SDI as well, and LEVEL adds VALUE or, failing that, PATH. For example, id 0, rg 3 and
    ''' pi 12 give " - RG:3 - SDI:12". If every value is zero or less, the result is "".
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m9 As String, ByVal num_part_m9 As Integer, ByVal id_bosh_m9 As Integer, ByVal level_bosh_m9 As Integer, ByVal value_bosh_m9 As Integer, ByVal ph_bosch_m9 As Integer, ByVal cf_bosch_m9 As Integer, ByVal rg_bosch_m9 As Integer, ByVal pi_bosch_m9 As Integer, ByVal ai_bosch_m9 As Integer, ByVal ti_bosch_m9 As Integer, ByVal pa_bosch_m9 As Integer, ByVal pt_bosch_m9 As Integer) As String
        Dim mensaje_bosch_rt As String = ""
        Dim rset As New ADODB.Recordset
        Try
            If id_bosh_m9 > 0 Then
                ' When the user is found, the text reads " - ID: <nombre> - 5 - CRD: 5" for id 5,
                ' because CRD is added whether or not the lookup finds a row.
                rset.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m9 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rset.EOF Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - ID: " & rset.Fields.Item("nombre").Value.ToString() & " - " & id_bosh_m9
                End If
                rset.Close()
                rset = Nothing
                mensaje_bosch_rt = mensaje_bosch_rt & " - CRD: " & id_bosh_m9
                If ti_bosch_m9 > 0 Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - TIME:" & ti_bosch_m9
                End If
                If ai_bosch_m9 > 0 Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - SKED:" & ai_bosch_m9
                End If
                Return mensaje_bosch_rt
            End If
            If rg_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - RG:" & rg_bosch_m9
                If pi_bosch_m9 > 0 Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - SDI:" & pi_bosch_m9
                End If
            ElseIf pi_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - SDI:" & pi_bosch_m9

            ElseIf ti_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - TIME:" & ti_bosch_m9

            ElseIf ai_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - SKED:" & ai_bosch_m9

            ElseIf level_bosh_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - LEVEL:" & level_bosh_m9
                If value_bosh_m9 > 0 Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - VALUE:" & value_bosh_m9
                ElseIf pa_bosch_m9 > 0 Then
                    mensaje_bosch_rt = mensaje_bosch_rt & " - PATH:" & pa_bosch_m9
                End If

            ElseIf ph_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - PH:" & ph_bosch_m9

            ElseIf cf_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - ICF:" & cf_bosch_m9

            ElseIf pt_bosch_m9 > 0 Then
                mensaje_bosch_rt = mensaje_bosch_rt & " - PT:" & pt_bosch_m9
            End If
            Return mensaje_bosch_rt
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - mensaje_bosch - " & cuenta_mst_m9)
            If rset IsNot Nothing AndAlso rset.State > 0 Then rset.Close()
            Return mensaje_bosch_rt
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of the camera pop-up queued for an account and zone, as text, or "0". It
    ''' first reads the camera for that zone, queues a pop-up when vlc_player is "True", then looks
    ''' the pop-up id up.
    ''' </summary>
    Private Function verifica_camera_ip_m9(ByVal cuenta_m9 As String, ByVal us_zn_m9 As String) As String
        Dim Resp As String
        Dim rset As ADODB.Recordset
        Dim us_zn As Integer
        ' This is an implicit String-to-Integer conversion outside the Try, so a zone that is not
        ' numeric throws to the caller. Zones are compared as CAST(zona AS SIGNED) in both
        ' queries, so a stored "007" matches 7.
        us_zn = us_zn_m9
        Resp = "0"
        Try
            rset = New ADODB.Recordset
            rset.Open(comando_param_m9(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn, cuenta_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' If several cameras match the account and zone, only the first row read is used.
            If Not rset.EOF() Then
                Try
                    If IsDBNull(rset.Fields.Item("vlc_player").Value) = False Then
                        ' Only a value whose text is exactly "True" queues a pop-up.
                        If rset.Fields.Item("vlc_player").Value.ToString = "True" Then
                            ' The INSERT ... SELECT with NOT EXISTS adds the row only if no
                            ' pop_up_cam row already equals it in all nine columns, so repeated
                            ' alarms do not stack duplicates. The 18 arguments are the same nine
                            ' values twice, and the zone is stored as the cast integer.
                            comando_param_m9(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as cm,? as ip,? as a,? as b,? as c,? as d,? as e,? as ar,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1", rset.Fields.Item("cuenta_mst").Value, rset.Fields.Item("direccion_IP").Value, rset.Fields.Item("chrome").Value, rset.Fields.Item("vlc_player").Value, rset.Fields.Item("usuario").Value, rset.Fields.Item("password").Value, rset.Fields.Item("grabador").Value, rset.Fields.Item("area").Value, rset.Fields.Item("tmp_zone").Value, rset.Fields.Item("cuenta_mst").Value, rset.Fields.Item("direccion_IP").Value, rset.Fields.Item("chrome").Value, rset.Fields.Item("vlc_player").Value, rset.Fields.Item("usuario").Value, rset.Fields.Item("password").Value, rset.Fields.Item("grabador").Value, rset.Fields.Item("area").Value, rset.Fields.Item("tmp_zone").Value).Execute()
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m9  - insert into    - " & ex.Message)
                End Try
                ' The pop-up lookup runs even when nothing was inserted, so a pop-up already
                ' queued for the zone still returns its id. With several rows, the first id read
                ' is returned.
                Dim rset_3 As New ADODB.Recordset
                Try
                    rset_3.Open(comando_param_m9(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_zn, cuenta_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rset_3.EOF Then
                        Resp = rset_3.Fields.Item("id").Value.ToString
                        rset_3.Close()
                        rset_3 = Nothing
                        rset.Close()
                        rset = Nothing
                        Return Resp
                    Else
                        If (rset_3 IsNot Nothing) Then
                            If rset_3.State > 0 Then rset_3.Close()
                            rset_3 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m9  - select popupcam    - " & ex.Message)
                    If (rset_3 IsNot Nothing) Then
                        If rset_3.State > 0 Then rset_3.Close()
                        rset_3 = Nothing
                    End If
                End Try
            End If
            rset.Close()
            rset = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m9  - consulta    - " & ex.Message)
        End Try
        ' The result stays "0" when there is no camera, no pop-up for the zone, or any query
        ' fails.
        Return Resp
    End Function


End Module
