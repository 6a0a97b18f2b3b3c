' Records GPS-tagged alarm events into a history table, builds short text suffixes from numeric
' event fields, finds or registers camera pop-up rows for an account and zone, and wraps SQL text
' with positional parameters. hist_dat_gps is the main path: it normalizes the event's date and
' time, calls hist_cuenta, resolves the account id, makes sure the hst_gps schema and its historia
' table exist, then inserts through comando_param. The code relies on module-level state it does
' not own: the connections base_ver and dbs, the values fecha_mon and hora_mon, errors_log and
' eventlog_control. Every SQL value except zone numbers goes through comando_param.
Imports System.ServiceProcess
Imports System.IO.Ports
Imports System.Math
Imports System.Net.Mail
Imports System.Media
Imports System.Net.Sockets

Partial Module Module2_2
    ''' <summary>
    ''' Reorders a dd/MM/yyyy text date into yyyy-MM-dd using the invariant culture. Any other
    ''' layout, such as a single-digit day or a trailing time part, makes ParseExact throw;
    ''' hist_dat_gps catches that in its outer handler and logs it.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m2 As String) As String
        Dim fechadb As String
        fechadb = Date.ParseExact(fecha_m2, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Return fechadb
    End Function
    ''' <summary>
    ''' Expects an array of at least 15 slots in the fixed order read below. It returns True only
    ''' when the final insert succeeds; every failure path leaves the default False.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m2() As Object) As Boolean
        Dim cuenta_mst_m2, num_part_m2, nombre_m2, particion_m2, hora_m2, fecha_m2, latitud_m2, longitud_m2, codigo_m2, tipo_m2, descripcion_m2, prioridad_m2, receptor_m2, linea_m2, id_disp_m2 As Object
        cuenta_mst_m2 = array_hist_dat_gps_m2(0)
        num_part_m2 = array_hist_dat_gps_m2(1)
        nombre_m2 = array_hist_dat_gps_m2(2)
        particion_m2 = array_hist_dat_gps_m2(3)
        hora_m2 = array_hist_dat_gps_m2(4)
        fecha_m2 = array_hist_dat_gps_m2(5)
        latitud_m2 = array_hist_dat_gps_m2(6)
        longitud_m2 = array_hist_dat_gps_m2(7)
        codigo_m2 = array_hist_dat_gps_m2(8)
        tipo_m2 = array_hist_dat_gps_m2(9)
        descripcion_m2 = array_hist_dat_gps_m2(10)
        prioridad_m2 = array_hist_dat_gps_m2(11)
        receptor_m2 = array_hist_dat_gps_m2(12)
        linea_m2 = array_hist_dat_gps_m2(13)
        id_disp_m2 = array_hist_dat_gps_m2(14)
        Dim fechadb, horadb, mtn_hist_dat_gps As String
        Dim rs_m2 As ADODB.Recordset
        Dim cnn_h_m2 As New ADODB.Connection
        Try
            fechadb = fecha_format(fecha_m2)
            ' DateTime.Parse follows the current culture, and the result is forced to 24-hour
            ' text, so "3:05 PM" becomes "15:05:00".
            horadb = Format(DateTime.Parse(hora_m2), "HH:mm:ss")
            ' hist_cuenta receives the account exactly as it arrived. Only after this call is
            ' cuenta_mst_m2 replaced by val_cuenta_id, so the insert and later log lines use the
            ' resolved id.
            Call hist_cuenta(fechadb, horadb, cuenta_mst_m2, nombre_m2, particion_m2, num_part_m2, codigo_m2, tipo_m2, descripcion_m2)
            cuenta_mst_m2 = val_cuenta_id(cuenta_mst_m2)
            mtn_hist_dat_gps = "hst_gps"
            ' Exit Do is reached only after the schema check completes without an exception. While
            ' the query keeps throwing, the loop resets base_ver through base_datver and tries
            ' again.
            Do
                rs_m2 = New ADODB.Recordset
                Try
                    rs_m2.Open("select schema_name from schemata WHERE schema_name = '" & mtn_hist_dat_gps & "'", base_ver)
                    If rs_m2.EOF Then
                        ' carga_db runs only when crear_basdat returns True. Otherwise cnn_h_m2 is
                        ' left unopened, and the Execute calls below fail into their own catch
                        ' blocks.
                        If crear_basdat(base_ver, mtn_hist_dat_gps) Then
                            If carga_db(cnn_h_m2, mtn_hist_dat_gps) Then
                            End If
                        End If
                    Else
                        carga_db(cnn_h_m2, mtn_hist_dat_gps)
                    End If
                    rs_m2.Close()
                    rs_m2 = Nothing
                    Exit Do
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_m2 Is Nothing Then
                        ' An open recordset is closed but keeps its reference; only a closed one
                        ' is set to Nothing. The same pattern applies to base_ver below.
                        If rs_m2.State > 0 Then rs_m2.Close() Else rs_m2 = Nothing
                    End If
                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then base_ver.Close() Else base_ver = Nothing
                    End If
                    Call base_datver()
                End Try
            Loop
            Try
                ' Creates the table only when it is absent. A failure is logged with the event's
                ' identifying fields, and execution continues to the insert.
                cnn_h_m2.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descripcion_m2)
            End Try
            ' These three ALTERs add columns that older copies of historia may lack. When a column
            ' already exists the statement throws, and the exception is ignored on purpose.
            Try
                cnn_h_m2.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                cnn_h_m2.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try
            Try
                cnn_h_m2.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try
            Try
                ' The fecha and hora columns take the module's fecha_mon and hora_mon, while the
                ' event's own converted date and time go into fecha_d and hora_d. The 18 values
                ' bind to the 18 placeholders in column-list order.
                comando_param(cnn_h_m2, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_mst_m2, fecha_mon, prioridad_m2, hora_mon, nombre_m2, particion_m2, tipo_m2, codigo_m2, descripcion_m2, num_part_m2, horadb, fechadb, "Registro Automático del Sistema", receptor_m2, linea_m2, latitud_m2, longitud_m2, id_disp_m2).Execute()
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descripcion_m2)
            End Try
            ' Closes the connection on the normal path. The outer catch repeats the same cleanup
            ' when an earlier step throws.
            If Not cnn_h_m2 Is Nothing Then
                If cnn_h_m2.State > 0 Then cnn_h_m2.Close()
                cnn_h_m2 = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If Not cnn_h_m2 Is Nothing Then
                If cnn_h_m2.State > 0 Then cnn_h_m2.Close()
                cnn_h_m2 = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descripcion_m2)
        End Try
    End Function
    ''' <summary>
    ''' Returns a suffix made of " - LABEL:value" pieces, or an empty string. The first positive
    ''' value in the order id, rg, pi, ti, ai, level, ph, cf, pt picks the branch. For example, id
    ''' 0, rg 3 and pi 2 give " - RG:3 - SDI:2".
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m2 As String, ByVal num_part_m2 As Integer, ByVal id_bosh_m2 As Integer, ByVal level_bosh_m2 As Integer, ByVal value_bosh_m2 As Integer, ByVal ph_bosch_m2 As Integer, ByVal cf_bosch_m2 As Integer, ByVal rg_bosch_m2 As Integer, ByVal pi_bosch_m2 As Integer, ByVal ai_bosch_m2 As Integer, ByVal ti_bosch_m2 As Integer, ByVal pa_bosch_m2 As Integer, ByVal pt_bosch_m2 As Integer) As String
        Dim texto_descrip As String
        Dim rs As ADODB.Recordset
        texto_descrip = ""
        Try
            If id_bosh_m2 > 0 Then
                rs = New ADODB.Recordset
                ' When a usuarios row matches the id, its nombre is added before the CRD piece.
                ' For id 12 with a match this gives " - ID: <nombre> - 12 - CRD: 12", and without
                ' a match only " - CRD: 12".
                rs.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m2 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs.EOF Then
                    texto_descrip = texto_descrip & " - ID: " & rs.Fields("nombre").Value.ToString & " - " & id_bosh_m2
                End If
                rs.Close()
                rs = Nothing
                texto_descrip = texto_descrip & " - CRD: " & id_bosh_m2
                If ti_bosch_m2 > 0 Then texto_descrip = texto_descrip & " - TIME:" & ti_bosch_m2
                If ai_bosch_m2 > 0 Then texto_descrip = texto_descrip & " - SKED:" & ai_bosch_m2
            ElseIf rg_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - RG:" & rg_bosch_m2
                If pi_bosch_m2 > 0 Then texto_descrip = texto_descrip & " - SDI:" & pi_bosch_m2
            ElseIf pi_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - SDI:" & pi_bosch_m2
            ElseIf ti_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - TIME:" & ti_bosch_m2
            ElseIf ai_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - SKED:" & ai_bosch_m2
            ElseIf level_bosh_m2 > 0 Then
                texto_descrip = texto_descrip & " - LEVEL:" & level_bosh_m2
                ' Within the level branch, a positive value is shown instead of path; path appears
                ' only when value is 0 or negative.
                If value_bosh_m2 > 0 Then
                    texto_descrip = texto_descrip & " - VALUE:" & value_bosh_m2
                ElseIf pa_bosch_m2 > 0 Then
                    texto_descrip = texto_descrip & " - PATH:" & pa_bosch_m2
                End If
            ElseIf ph_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - PH:" & ph_bosch_m2
            ElseIf cf_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - ICF:" & cf_bosch_m2
            ElseIf pt_bosch_m2 > 0 Then
                texto_descrip = texto_descrip & " - PT:" & pt_bosch_m2
            End If
            Return texto_descrip
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - mensaje_bosch - " & cuenta_mst_m2)
            ' On an error, the caller still receives whatever text was built before the failure.
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            Return texto_descrip
        End Try
    End Function
    ''' <summary>
    ''' Returns the id of a pop_up_cam row for the account and zone, or "0" when no camera or pop-up
    ''' row is found or a query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m2(ByVal cuenta_m2 As String, ByVal us_zn_m2 As String) As String
        Dim rs_chip_m2 As ADODB.Recordset
        Dim tmp_zone_m2 As Integer
        ' The implicit conversion to Integer happens before the Try, so a non-numeric zone throws
        ' to the caller. The zone is later concatenated into the SQL as a number, and both queries
        ' compare it against the CAST of the stored zona column.
        tmp_zone_m2 = us_zn_m2
        verifica_camera_ip_m2 = "0"
        Try
            rs_chip_m2 = New ADODB.Recordset
            rs_chip_m2.Open(comando_param(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & tmp_zone_m2, cuenta_m2), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_chip_m2.EOF Then
                Dim rs_popc_m2 As ADODB.Recordset
                Try
                    ' A pop-up row is inserted only when vlc_player reads as "True". The NOT
                    ' EXISTS subquery skips the insert when a row with the same nine values is
                    ' already present, so repeated events do not duplicate it.
                    If Not IsDBNull(rs_chip_m2.Fields("vlc_player").Value) AndAlso rs_chip_m2.Fields("vlc_player").Value.ToString = "True" Then
                        comando_param(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1",
                            rs_chip_m2.Fields("cuenta_mst").Value.ToString, rs_chip_m2.Fields("direccion_IP").Value.ToString, rs_chip_m2.Fields("chrome").Value.ToString, rs_chip_m2.Fields("vlc_player").Value.ToString, rs_chip_m2.Fields("usuario").Value.ToString, rs_chip_m2.Fields("password").Value.ToString, rs_chip_m2.Fields("grabador").Value.ToString, rs_chip_m2.Fields("area").Value.ToString, rs_chip_m2.Fields("tmp_zone").Value.ToString,
                            rs_chip_m2.Fields("cuenta_mst").Value.ToString, rs_chip_m2.Fields("direccion_IP").Value.ToString, rs_chip_m2.Fields("chrome").Value.ToString, rs_chip_m2.Fields("vlc_player").Value.ToString, rs_chip_m2.Fields("usuario").Value.ToString, rs_chip_m2.Fields("password").Value.ToString, rs_chip_m2.Fields("grabador").Value.ToString, rs_chip_m2.Fields("area").Value.ToString, rs_chip_m2.Fields("tmp_zone").Value.ToString).Execute()
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m2  - insert into    - " & ex.Message)
                End Try
                ' This lookup runs whether or not an insert happened, so an existing pop-up row
                ' for the account and zone is returned even when vlc_player is not "True". Only
                ' the first row's id is used.
                rs_popc_m2 = New ADODB.Recordset
                Try
                    rs_popc_m2.Open(comando_param(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and  CAST(zona AS SIGNED) = " & tmp_zone_m2, cuenta_m2), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_popc_m2.EOF Then
                        Dim id_chk_tmp_m2 As String
                        id_chk_tmp_m2 = rs_popc_m2.Fields("id").Value.ToString
                        rs_popc_m2.Close()
                        rs_popc_m2 = Nothing
                        rs_chip_m2.Close()
                        rs_chip_m2 = Nothing
                        Return id_chk_tmp_m2
                    Else
                        If Not rs_popc_m2 Is Nothing Then
                            If rs_popc_m2.State > 0 Then rs_popc_m2.Close()
                            rs_popc_m2 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m2  - select popupcam    - " & ex.Message)
                    If Not rs_popc_m2 Is Nothing Then
                        If rs_popc_m2.State > 0 Then rs_popc_m2.Close()
                        rs_popc_m2 = Nothing
                    End If
                End Try
            End If
            ' This point is reached when no camera matched or no pop-up row was found, and the
            ' return value stays "0".
            rs_chip_m2.Close()
            rs_chip_m2 = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m2  - consulta    - " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a text command without running it; the caller must call Execute or pass it to
    ''' Recordset.Open. Each value becomes an adVarChar input parameter, in the same order as the ?
    ''' placeholders.
    ''' </summary>
    Private Function comando_param(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull become an empty string. The size is raised to at least 1, so ""
            ' gets size 1 and "abc" gets size 3.
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function
End Module
